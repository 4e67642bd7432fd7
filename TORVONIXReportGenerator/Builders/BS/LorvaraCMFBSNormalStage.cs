/*
 * Writes the normal-stage section of the report for a BS composite slab. A gate on the analysis
 * state and the print options comes first, then a page break and a header, then the span, loading,
 * shear, bending, fire, deflection and dynamic tables in a fixed order. Every method re-reads the
 * same analysis output through LorvaraReportHelper.GetAnalysisOutput and mostly just formats it.
 * Only the load totals, the deflection limits and their unity factors, the fire moment ratio and a
 * few display values are computed here. Formula strings echo the input terms beside each stored
 * result, so editing them never changes a result. Tables made here are handed to AddCommonTable
 * before their rows are filled in.
 */
using System;
using System.Linq;
using TORVONIXShared.DataStructure;
using TORVONIXReportGenerator;
using TORVONIXReportGenerator.Builders;
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;
using TORVONIXAnalysisOutput;
using TORVONIXShared;
using TORVONIXDataModel;

namespace TORVONIXReportGenerator.Builders.BS
{
    /// <summary>
    /// Has no instance state and every member is static, so Build can be called again for another
    /// model; the only shared value is the eq prefix.
    /// </summary>
    class LorvaraCMFBSNormalStage
    {
        /// <summary>
        /// Prefix put before formula and result cells so that continuation rows read as "= value".
        /// It is static and not readonly, so changing it alters every table in the section.
        /// </summary>
        static string eq = "= ";
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            // -------------------------------------
            if (!(model.IsAnalysed() && model.ProfileData.PermanentShuttering != LorvaraTORVONIXPermanentShuttering.Yes
                && LorvaraReportHelper.Options.PrintingFullOutput)
                || !LorvaraReportHelper.Options.PrintingNormalStage)
            {
                // Build returns early unless all four conditions hold: the model is analysed,
                // permanent shuttering is not Yes, full output is on and normal-stage printing is
                // on. For example, with PrintingNormalStage false an analysed model still prints
                // nothing here.
                return;
            }
            // Add a page break
            reportGenerator.AddPageBreak(BreakLocation.Start, false);
            // The subsections are appended under this header in call order, so the fire check
            // appears before the deflection check in the report.
            reportGenerator.AddHeader1("9.Normal Stage");
            // -------------------------------------
            PrntSpanData(reportGenerator, model);
            PrntLoadingsData(reportGenerator, model);
            PrntShearResistanceCheck(reportGenerator, model);
            PrntBendingCheck(reportGenerator,model);
            PrntFireCheck(reportGenerator, model);
            PrntDeflectionCheck(reportGenerator, model);
            DynamicSensitivityCheck(reportGenerator, model);
        }
        /// <summary>
        /// Shows the two candidate spans as text. The Le it reports is read from slab_Leff; the
        /// smaller of the two is not worked out here.
        /// </summary>
        static private void PrntSpanData(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            LorvaraCMFGDAOutput a = LorvaraReportHelper.GetAnalysisOutput(model);
            // ---------------------------
            reportGenerator.AddHeader2("• Effective Composite Span");
            var tbl = new LorvaraTORVONIXCommonTable();
            tbl.ColWidths = new Double[] { 3, 3, 0, 0 };
            reportGenerator.AddCommonTable(tbl);

            tbl.AddRow("Effective span Le, is the smaller of", "");
            tbl.AddRow("1) c/c of supports", Frm(a.span, "m"));
            tbl.AddRow("2) clear span + slab overall depth - depth to centroid (yp)",
                            Frm(a.deck_clearSpan) + "  +  " + Frm(a.slab_h) + "/ 1000   -  " + Frm(a.deck_yp) + "/ 1000 ");
            // Second candidate, with the millimetre depths converted to metres. A clear span of
            // 3.0 m, slab_h of 130 and yp of 50 give 3.0 + 0.13 - 0.05 = 3.08 m.
            tbl.AddRow("", Frm(a.deck_clearSpan + (a.slab_h) / 1000d - (a.deck_yp) / 1000d, "m"));
            tbl.AddRow("Therefore Le", "= " + Frm(a.slab_Leff, "m"));
        }

        /// <summary>
        /// Unlike most sections, this one computes its totals from the per-component loads and
        /// partial safety factors in the output instead of printing stored totals.
        /// </summary>
        static private void PrntLoadingsData(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            LorvaraCMFGDAOutput g = LorvaraReportHelper.GetAnalysisOutput(model);

            // ---Calculate line loads----
            double dld_cLoadUnfactored = g.lLoad_dld + g.lLoad_dlcD + g.lLoad_reinft;
            // ---Factored total dead----
            double dld_cLoadFactored = (g.lLoad_dld + g.lLoad_dlcD + g.lLoad_reinft) * g.psf_dead;

            // ---Total imposed line load----
            double ild_cLoadUnfactored = g.lLoad_ilo + g.lLoad_ilp;
            // Imposed loads are factored with psf_live, while the dead and superimposed groups
            // both use psf_dead.
            double ild_cLoadFactored = (g.lLoad_ilo + g.lLoad_ilp) * g.psf_live;

            double ssd_cLoadUnfactored = g.lLoad_scs + g.lLoad_sfi + g.lLoad_ssd;
            double ssd_cLoadFactored = (g.lLoad_scs + g.lLoad_sfi + g.lLoad_ssd) * g.psf_dead;

            double tot_cLoadUnfactored = g.lLoad_dld + g.lLoad_dlcD + g.lLoad_reinft + g.lLoad_ilo + g.lLoad_ilp +
                                          g.lLoad_scs + g.lLoad_sfi + g.lLoad_ssd;
            // The factored total is the sum of the three factored groups. Dead 3.0 × 1.4 = 4.2,
            // imposed 5.0 × 1.6 = 8.0 and superimposed 1.0 × 1.4 = 1.4 give 13.6, against an
            // unfactored 9.0.
            double tot_cLoadFactored = (g.lLoad_dld + g.lLoad_dlcD + g.lLoad_reinft) * g.psf_dead + (g.lLoad_ilo + g.lLoad_ilp) * g.psf_live +
                                          (g.lLoad_scs + g.lLoad_sfi + g.lLoad_ssd) * g.psf_dead;
            // ---------------------------
            reportGenerator.AddHeader2("• Loadings");
            var tbl = new LorvaraTORVONIXCommonTable();
            tbl.ColWidths = new Double[] { 2.25, 1.5, 1.5 };
            reportGenerator.AddCommonTable(tbl);

            // The first header cell is blank so the load names sit under an empty heading beside
            // the two value columns.
            tbl.AddRow("", "Unfactored (kN/m²)", "Factored (kN/m²)");
            tbl.AddRow("Dead (Profile, concrete, reinforcement)", Frm(dld_cLoadUnfactored), Frm(dld_cLoadFactored));
            tbl.AddRow("Imposed", Frm(ild_cLoadUnfactored), Frm(ild_cLoadFactored));
            tbl.AddRow("Superimposed (Ceiling, services, screed, finishes)", Frm(ssd_cLoadUnfactored), Frm(ssd_cLoadFactored));
            tbl.AddRow("Total", Frm(tot_cLoadUnfactored), Frm(tot_cLoadFactored));
            reportGenerator.AddText("Note: All line and point loads described above in 'Loading Details' are applied at the Normal stage");
        }

        /// <summary>
        /// Prints vertical shear, shear bond and punching checks, each in its own three-column
        /// table. tbl is reassigned for each new table, so rows always go to the one added most
        /// recently.
        /// </summary>
        static private void PrntShearResistanceCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            LorvaraCMFGDAOutput a = LorvaraReportHelper.GetAnalysisOutput(model);
            // ------------------
            reportGenerator.AddHeader2("• Shear Resistance Check (BS 5950-4 Clause 6.5.1)");
            var tbl = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            tbl.AddRow("Maximum applied shear", Frm(a.ns_Va, "kN/m"));
            // Formula text only: deck_br * deck_ds_V * ns_vc / deck_st is shown beside ns_Vr,
            // which is read from the output, not evaluated from these terms.
            string tmp = String.Format("{0} * {1} * {2} / {3}",
                LorvaraReportHelper.FM(a.deck_br),
                LorvaraReportHelper.FM(a.deck_ds_V),
                LorvaraReportHelper.FM(a.ns_vc),
                LorvaraReportHelper.FM(a.deck_st));
            tbl.AddRow("Vertical shear resistance", eq + tmp);
            tbl.AddRow("", eq + Frm(a.ns_Vr, "kN/m"));
		    // The unity factor text is Va over Vr, but the pass/fail row uses the stored
		    // SlabVerticalShearUF; the two are not checked against each other here.
		    string tmp2 = String.Format("{0} / {1} ", LorvaraReportHelper.FM(a.ns_Va), LorvaraReportHelper.FM(a.ns_Vr));
            tbl.AddRow("UNITY FACTOR", eq + tmp2);
            tbl.AddRow("", LorvaraReportHelper.UFLimitFormat(a.SlabVerticalShearUF), LorvaraReportHelper.Passed(a.SlabVerticalShearUF));
            // -----------------
            reportGenerator.AddHeader2("• Shear Bond Check (BS 5950-4 Clause 6.4.2)");
            tbl = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            tbl.AddRow("Shear span (Clause 6.4.2)", Frm(a.ns_Lv, "m"));

            // --------------------------
            if (a.deck_Prop == 0)
            {
                // When deck_Prop is 0, the applied bond shear is shown as Va less 1.4 times the
                // dead line load times half the effective span. With Va 10, dead 3.0 and Le 3.0
                // that is 10 - 6.3 = 3.7, yet the printed result is still ns_Vas.
                string tmp3 = String.Format("{0} - 1.4 * {1} * 0.5 * {2} * 1.0",
                    LorvaraReportHelper.FM(a.ns_Va),
                    LorvaraReportHelper.FM(a.lLoad_dld + a.lLoad_dlcD + a.lLoad_reinft),
                    LorvaraReportHelper.FM(a.slab_Leff));
                tbl.AddRow("Applied bond shear", eq + tmp3);
                tbl.AddRow("", eq + Frm(a.ns_Vas, "kN/m"));
            }
            else
            {
                // For any non-zero deck_Prop only the stored ns_Vas is printed, without a formula.
                tbl.AddRow("Applied bond shear", Frm(a.ns_Vas, "kN/m"));
            }

            // ------------------
            string tmp4 = String.Format("( 1000 * {0} / 1.25 ) * [ {1} * {2} / ( 1000 * ( {3} * 1000 )) + {4:#0.0000} * sqrt({5}) ] / 1000 ",
                a.deck_dd,
                LorvaraReportHelper.FM(a.deck_Mr),
                LorvaraReportHelper.FM(a.deck_ap),
                LorvaraReportHelper.FM(a.ns_Lv),
                a.deck_Kr,
                LorvaraReportHelper.FM(a.slab_fcu));
            // ---------------
            if (model.IsBarApplicable())
            {
                // Vs2 terms for bar reinforcement: depth slab_h minus the bar axis distance, a 0.2
                // * slab_h term that the text halves, bar area π(d/2)² (a 12 mm bar gives about
                // 113.1 mm²), the bar yield, and 1000 / deck_st.
                double tmpX = (a.slab_h - model.BarData.AxisDistance);
                double tmpX1 = (0.2 * a.slab_h);
                double tmpX2 = Math.PI * Math.Pow((model.BarData.Diameter.Value) / 2, 2);
                double tmpX3 = (model.BarData.Yield);
                double tmpX4 = (1000 / a.deck_st);
                // Placeholders are not in variable order: {2} is the yield tmpX3 and {3} is the
                // area tmpX2, so the text reads yield * area * tmpX4.
                string tmp5 = String.Format("( ({0} - {1}/2) / 1.25 ) * [{2} * {3} * {4}/ ( {5} * 1000 )  ] / 1000 ",
                    LorvaraReportHelper.FM(tmpX),
                    LorvaraReportHelper.FM(tmpX1),
                    LorvaraReportHelper.FM(tmpX3),
                    LorvaraReportHelper.FM(tmpX2),
                    LorvaraReportHelper.FM(tmpX4),
                    LorvaraReportHelper.FM(a.ns_Lv));
                // The text says the smaller of Vs1 + Vs2 and 2 * Vs1 applies. That choice is made
                // in the analysis, and the result row after this branch prints its stored value.
                tbl.AddRow("Bond Resistance (Clause 6.4.1)", "is the smaller of (Vs1+Vs2) or (2*Vs1) where:");
                tbl.AddRow("Vs1", eq + tmp4);
                // An empty row, used only to space Vs1 from Vs2.
                tbl.AddRow("");
                tbl.AddRow("Vs2", eq + tmp5);
            }
            else 
            {
                // Without bars the bond resistance is Vs1 alone. tmp4 inserts deck_dd unformatted
                // and deck_Kr with four decimals from its #0.0000 specifier, unlike the
                // FM-formatted terms.
                tbl.AddRow("Bond Resistance (Clause 6.4.1)", eq + tmp4);
            }
            // ns_V_deck and ns_V_stud are divided by 1000 for these kN/m rows, while ns_Vas and
            // ns_VS are printed as stored.
            tbl.AddRow("", eq + Frm(a.ns_V_deck / 1000, "kN/m"));
            tbl.AddRow("Anchorage Resistance", Frm(a.ns_V_stud / 1000, "kN/m"));
            // The total is shown as the deck resistance plus half the anchorage, e.g. 20 + 8 / 2 =
            // 24. The number printed under it is the stored ns_VS.
            string tmp6 = String.Format("{0} + ( {1} / 2 )", LorvaraReportHelper.FM(a.ns_V_deck / 1000), LorvaraReportHelper.FM(a.ns_V_stud / 1000));
            tbl.AddRow("Total Resistance", eq + tmp6);
            tbl.AddRow("", eq + Frm(a.ns_VS, "kN/m"));
            string tmp7 = String.Format("{0} / {1}", LorvaraReportHelper.FM(a.ns_Vas), LorvaraReportHelper.FM(a.ns_VS));
            tbl.AddRow("UNITY FACTOR", eq + tmp7);
            tbl.AddRow("", LorvaraReportHelper.UFLimitFormat(a.SlabShearBondUF), LorvaraReportHelper.Passed(a.SlabShearBondUF));

            // -----------------
            reportGenerator.AddHeader2("• Punching Shear Check (Clause 6.5.2)");
            tbl = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            // punch_failLoad goes to AddRow directly, without Frm, so no unit is appended.
            tbl.AddRow("Critical load for punching shear", a.punch_failLoad);
            tbl.AddRow("Critical perimeter", Frm(a.punch_shearA, "mm²"));
            tbl.AddRow("Applied punching shear stress", Frm(a.punch_punchVMax, "N/mm²"));
            tbl.AddRow("Punching shear strength", Frm(a.punch_punchVdes, "N/mm²"));
            // The punching unity factor shares a row with its label and has no formula text.
            tbl.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(a.SlabShearPunchUF), LorvaraReportHelper.Passed(a.SlabShearPunchUF));
        }

        /// <summary>
        /// Lists the stress-block quantities in the order they build up the moment resistance, then
        /// shows Map / MrP as text. Every number, ns_MrP included, is a stored result.
        /// </summary>
        static private void PrntBendingCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            LorvaraCMFGDAOutput a = LorvaraReportHelper.GetAnalysisOutput(model);
            // ------------------
            reportGenerator.AddHeader2("• Bending Resistance Check (BS 5950-4 Clause 6.3)");
            var tbl = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            tbl.AddRow("Applied Bending Moment", Frm(a.ns_Map, "kNm/m"));
            tbl.AddRow("Depth of concrete stress block", Frm(a.deck_dc, "mm"));
            tbl.AddRow("Tension in decking", Frm(a.deck_Fdeck, "kN/m"));
            tbl.AddRow("Tension in bar reinforcement", Frm(a.deck_Fbar, "kN/m"));
            tbl.AddRow("Depth to resultant tension", Frm(a.deck_ds_m, "mm"));
            tbl.AddRow("Lever arm", Frm(a.deck_z, "mm"));
            tbl.AddRow("Compression in concrete", Frm(a.deck_Fcon, "kN/m"));
            tbl.AddRow("Moment Resistance", Frm(a.ns_MrP, "kNm/m"));
	        string tmp = String.Format(" {0} / {1}", LorvaraReportHelper.FM(a.ns_Map), LorvaraReportHelper.FM(a.ns_MrP));
            tbl.AddRow("UNITY FACTOR", eq + tmp);
            tbl.AddRow("", LorvaraReportHelper.UFLimitFormat(a.SlabBendingUF), LorvaraReportHelper.Passed(a.SlabBendingUF));
        }

        /// <summary>
        /// Unlike the other checks, this one computes its own allowable deflections and unity
        /// factors for both clauses from the output limits.
        /// </summary>
        static private void PrntDeflectionCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            LorvaraCMFGDAOutput a = LorvaraReportHelper.GetAnalysisOutput(model);
            // -----------------
            reportGenerator.AddHeader2("• Deflection Check  (BS 5950-4 Clause 6.6.2a)");
            var tbl = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            tbl.AddRow("PROPERTIES:");
            tbl.AddRow("Modular ratio", LorvaraReportHelper.FM(model.SlabData.ModularRatio));
            tbl.AddRow("Uncracked section inertia", Frm(a.slab_Ixu, "mm4"));
            tbl.AddRow("Cracked section inertia", Frm(a.slab_Ixc, "mm4"));
            tbl.AddRow("DEFLECTION CHECKS:");
            tbl.AddRow("Clause 6.6.1(a) imposed load deflection", Frm(a.ns_def, "mm"));

            // --BS 6.6.1a: the imposed load deflection is limited to the smaller of the span ratio and the absolute limit--
            Double im_AllowableDef = Math.Min(a.slab_Leff * 1000 / a.lLoad_idL, a.lLoad_idLA);
            // Worked case: Leff 3.0 m with idL 360 gives 3000 / 360 ≈ 8.33 mm. With idLA 20 the
            // limit is 8.33 mm, and a 4.0 mm ns_def gives a UF of about 0.48. Pass or fail comes
            // from uf.Passed, not from a comparison made here.
            LorvaraTORVONIXUnityFactorOutput uf = new LorvaraTORVONIXUnityFactorOutput("uf_ns_def", a.ns_def / im_AllowableDef);
            bool passed = uf.Passed;
            // A passing row reads limit ≥ deflection, with the allowable value printed first.
            string cp = passed ? " ≥ " : " < ";
            string isPassed = passed ? "SATISFACTORY" : "UNSATISFACTORY";
            tbl.AddRow("Allowable deflection", String.Format("{0} mm {1} {2} mm (UF={3})",
                LorvaraReportHelper.FM(im_AllowableDef),
                cp,
                LorvaraReportHelper.FM(a.ns_def),
                LorvaraTORVONIXSharedFun.UFFrmt(uf.Value)),
                isPassed);
            // ---Deflection Check 6.6.1(b)--------
            Double ns_defTotal = a.ns_def + a.ns_defA;
            // Total deflection adds ns_defpr only when deck_Prop is non-zero; with deck_Prop 0 it
            // is ns_def + ns_defA.
            if (a.deck_Prop != 0)
            {
                ns_defTotal += a.ns_defpr;
            }
            tbl.AddRow("Clause 6.6.1(b) total deflection", Frm(ns_defTotal, "mm"));
            // --BS 6.6.1b: the total deflection is limited to the smaller of the span ratio and the absolute limit--
            im_AllowableDef = Math.Min(a.slab_Leff * 1000 / a.lLoad_tdL, a.lLoad_tdLA);
            // The same UF name is reused for the total check with a new value. For example, a 10
            // mm total against a 12 mm limit gives about 0.83.
            uf = new LorvaraTORVONIXUnityFactorOutput("uf_ns_def", ns_defTotal / im_AllowableDef);
            passed = uf.Passed;
            cp = passed ? " ≥ " : " < ";
            isPassed = passed ? "SATISFACTORY" : "UNSATISFACTORY";
            tbl.AddRow("Allowable deflection", String.Format("{0}mm {1} {2} mm (UF={3})",
                LorvaraReportHelper.FM(im_AllowableDef),
                cp,
                LorvaraReportHelper.FM(ns_defTotal),
                LorvaraTORVONIXSharedFun.UFFrmt(uf.Value)),
                isPassed);
        }

        /// <summary>
        /// Shows the fire spans and loads as formula text beside stored results. It then picks one
        /// of two moment checks by reinforcement type and ends with an uplift note.
        /// </summary>
        static private void PrntFireCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            LorvaraCMFGDAOutput a = LorvaraReportHelper.GetAnalysisOutput(model);
            // -----------------
            reportGenerator.AddHeader2("• Fire Resistance Check");
            var tbl = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            // -----------------
            tbl.AddRow("Effective span in fire, is the greater of:");
            string tmp4 = String.Format("{0} - {1} / 1000", LorvaraReportHelper.FM(a.span), LorvaraReportHelper.FM(a.supwidth));
            // Candidate 1 converts the support width from millimetres: a 3.5 m span with supwidth
            // 100 gives 3.4 m.
            double tmp5 = a.span - a.supwidth / 1000;
            tbl.AddRow(" 1) c/c supports - support width", eq + tmp4);
            tbl.AddRow("", eq + Frm(tmp5, "m"));
            string tmp6 = String.Format("{0} - 150 / 1000", LorvaraReportHelper.FM(a.span));
            // The d suffix keeps 150 / 1000 in floating point. Integer division would give 0 and
            // make this candidate equal the full span. A 3.5 m span gives 3.35 m.
            double tmp7 = a.span - 150 / 1000d;
            tbl.AddRow(" 2) cc supports - 150", eq + tmp6);
            tbl.AddRow("", eq + Frm(tmp7, "m"));
            // The greater of the two candidates is not chosen here; fire_Leff is printed as the
            // output holds it.
            tbl.AddRow("Therefore effective span in fire", Frm(a.fire_Leff, "m"));
            // -----------------
            string tmp = String.Format("{0} + {1} + {2} + {3} + {4} + {5}",
                LorvaraReportHelper.FM(a.lLoad_dld),
                LorvaraReportHelper.FM(a.lload_dlcSuperPonding * a.slab_rhoD / a.slab_rhoW),
                LorvaraReportHelper.FM(a.lLoad_scs),
                LorvaraReportHelper.FM(a.lLoad_sfi),
                LorvaraReportHelper.FM(a.lLoad_ssd),
                LorvaraReportHelper.FM(a.lLoad_reinft));
            // The dead-load text includes the ponding concrete load scaled by slab_rhoD /
            // slab_rhoW beside the other dead and superimposed parts. The figure printed under it
            // is the stored fire_SLW.
            tbl.AddRow("Fire dead load", eq + tmp);
            tbl.AddRow("", eq + Frm(a.fire_SLW, "kN/m²"));
            // -----------------
            string tmp2 = String.Format("{0} * {1} * {2}", 
                LorvaraReportHelper.FM(model.DesignSettings.Psf_Fire),
                LorvaraReportHelper.FM(a.fire_Pro), 
                LorvaraReportHelper.FM(a.Fire_ilo));
            // Non-permanent share: Psf_Fire * fire_Pro * Fire_ilo, e.g. 1.0 * 0.8 * 5.0 = 4.0.
            tbl.AddRow("Non-permanent fire imposed load", eq + tmp2);
            tbl.AddRow("", eq + Frm(a.fire_FIL1, "kN/m²"));
            // -----------------
            string tmp3 = String.Format("( 1 - {0} ) * {1} + {2}", 
                LorvaraReportHelper.FM(a.fire_Pro),
                LorvaraReportHelper.FM(a.Fire_ilo),
                LorvaraReportHelper.FM(a.Fire_ilp));
            // The permanent share is the rest of Fire_ilo plus Fire_ilp: (1 - 0.8) * 5.0 + 1.0 =
            // 2.0, so the total row shows 6.0.
            tbl.AddRow("Permanent fire imposed load", eq + tmp3);
            tbl.AddRow("", eq + Frm(a.fire_FIL2, "kN/m²"));
            // -----
            string tmp1 = String.Format("{0} + {1}", LorvaraReportHelper.FM(a.fire_FIL1), LorvaraReportHelper.FM(a.fire_FIL2));
            tbl.AddRow("Fire imposed load", eq + tmp1);
            // This sum is computed here rather than read from the output.
            tbl.AddRow("", eq + Frm(a.fire_FIL1 + a.fire_FIL2, "kN/m²"));
            // -----
            reportGenerator.AddText("Line or point loads are applied with a partial safety factor of 1.0");
            // ----------------------
            if (model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Mesh
                || (model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Fibre && !a.Out_fibre))
            {
                // Mesh, or fibre whose Out_fibre flag is false, gets a simple moment check. Fibre
                // with Out_fibre true goes to the profile tables instead.
                tbl = LorvaraReportHelper.AddThreeColTable(reportGenerator);
                // -----
                tbl.AddRow("Fire free moment",
                    String.Format("{0} ( + {1} m from Left Hand Support)", Frm(a.fire_Ma, "kNm/m"), LorvaraReportHelper.FM(a.fire_MposMax)));
                // -----
                tbl.AddRow("Moment resistance, sagging", Frm(a.fire_Msag, "kNm/m"));
                tbl.AddRow("Moment resistance, hogging", Frm(a.fire_Mhog, "kNm/m"));
                tbl.AddRow("Total moment resistance", Frm(a.fire_Mr, "kNm/m"));
                // -----
                Double tmpX = a.fire_Ma / a.fire_Mr;
                // The ratio fire_Ma / fire_Mr is computed here and fails only above 1, so exactly
                // 1.0 prints PASS; e.g. 9 / 10 = 0.9 passes.
                tbl.AddRow("UNITY FACTOR", LorvaraReportHelper.FM(tmpX), (tmpX > 1 ? "FAIL" : "PASS"));
            }
            else
            {
                // The tables appear only when fire_prd does not exceed fire_prdmax; otherwise this
                // branch prints nothing.
                if (a.fire_prd <= a.fire_prdmax)
                {
                    // --17/08/07 option checking--
                    if (a.OutputBendingDeflectionTable)
                    {
                        // The profile table depends on OutputBendingDeflectionTable, but the
                        // reaction and unity factor tables always follow once the fire_prd test
                        // passes.
                        nsPrintTableBMomentDProfiles(reportGenerator, model);
                    }
                    nsPrintTableSupportReactions(reportGenerator, model);
                    nsPrintTableUF(reportGenerator, model);
                }
            }
            // ------
            if (a.fire_upLift == -1)
            {
                // fire_upLift doubles as a flag: -1 and 0 print fixed notes, -99 prints nothing,
                // and any other value is printed as the force.
                reportGenerator.AddText("As spans are approximately equal, no check on uplift at an external support has been made");
            }
            else if (a.fire_upLift == 0)
            {
                reportGenerator.AddText("Uplift force assessed as zero");
            }
            else if (a.fire_upLift != -99)
            {
                // The raw double goes to String.Format without FM, so it keeps its default number
                // formatting.
                reportGenerator.AddText(String.Format("Uplift force = {0} kN/m", a.fire_upLift));
            }
        }

        /// <summary>
        /// The frequency is derived here as 18 / sqrt(ns_defD); an ns_defD of 4.0 gives 9.0 Hz.
        /// </summary>
        static private void DynamicSensitivityCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            LorvaraCMFGDAOutput a = LorvaraReportHelper.GetAnalysisOutput(model);
            // ---------------
            reportGenerator.AddHeader2("• Dynamic Sensitivity Check (LORVARA P354)");
            reportGenerator.AddText("*** NOTE: loads are dead + super-imposed dead + 10% imposed");
            var tbl = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            // Dividing by 1e4 shows the mm4 inertia in cm4.
            tbl.AddRow("Dynamic inertia (cracked section)", Frm(a.deck_Ix_dyn / 1e4, "cm4"));
            tbl.AddRow("Maximum deflection", Frm(a.ns_defD, "mm"));
            tbl.AddRow("Frequency", Frm(18 / Math.Sqrt(a.ns_defD), "Hz"));
            // ---
            string tmp = String.Format("{0}/{1}", LorvaraReportHelper.FM(a.lLoad_NFL), LorvaraReportHelper.FM(18 / Math.Sqrt(a.ns_defD)));
            // The text is lLoad_NFL over the computed frequency, so a higher frequency lowers it;
            // e.g. 4 / 9 ≈ 0.44. The pass row below uses the stored NaturalFrequencyUF.
            tbl.AddRow("UNITY FACTOR", eq + tmp);
            tbl.AddRow("", eq + LorvaraReportHelper.UFLimitFormat(a.NaturalFrequencyUF), 
                LorvaraReportHelper.Passed(a.NaturalFrequencyUF));
        }
        // -----------------------------------------------------------------------------
        static private void nsPrintTableBMomentDProfiles(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            // Prints ten stations, so Fire_xi, Fire_Mi and Fire_di must each hold at least ten
            // entries.
            reportGenerator.AddText("Bending Moment and Deflection Profiles:");

            LorvaraCMFGDAOutput a = LorvaraReportHelper.GetAnalysisOutput(model);
            var tbl = new LorvaraTORVONIXCommonTable();
            tbl.ColWidths = new Double[] { 1.25, 1.25, 1.25, 1.25 };
            reportGenerator.AddCommonTable(tbl);
            //----
            String c0 = "Station";
            String c1 = "Location (m)";
            String c2 = "Applied Moment(kNm)";
            String c3 = "Deflections (mm)";
            tbl.AddRow(c0, c1, c2, c3);

            String stationName;
            // The last station's label follows spanType: RHS for a single span, Central Support
            // for stDOUBLEorCONTINUOUS, otherwise the first internal support.
            if (a.spanType == a.stSINGLE)
            {
                stationName = "RHS";
            }
            else if (a.spanType == a.stDOUBLEorCONTINUOUS)
            {
                stationName = "Central Support";
            }
            else
            {
                stationName = "1st. int. Support";
            }

            // Station 1 is labelled LHS, station 10 takes stationName, and stations 2 to 9 show
            // their number.
            for (int ctr = 1; ctr <= 10; ctr++)
            {
                if (ctr == 1)
                {
                    c0 = "LHS";
                }
                else if (ctr == 10)
                {
                    c0 = stationName;
                }
                else
                {
                    c0 = ctr.ToString();
                }

                c1 = LorvaraReportHelper.FM(a.Fire_xi[ctr - 1]); // ---(ctr-1) because a.fire_xi[] is stored in 0-base array
                c2 = LorvaraReportHelper.FM(a.Fire_Mi[ctr - 1]);
                c3 = LorvaraReportHelper.FM(a.Fire_di[ctr - 1]);
                tbl.AddRow(c0, c1, c2, c3);
            }
        }
        // -------------05/10/07 print support reactions--------
        static private void nsPrintTableSupportReactions(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            // A single span gets three columns, with the right end at Fire_FibreSpan / 1000.
            // Multispan gets four columns, with the middle support at Fire_xi[9], the last profile
            // station.
            reportGenerator.AddText("Support Reactions:");

            LorvaraCMFGDAOutput a = LorvaraReportHelper.GetAnalysisOutput(model);
            var tbl = new LorvaraTORVONIXCommonTable();
            if (a.spanType == a.stSINGLE)
            {
                tbl.ColWidths = new Double[] { 1.25, 1.25, 1.25 };
                reportGenerator.AddCommonTable(tbl);

                tbl.AddRow("", "LH Support", "RH Support");
                tbl.AddRow("Location (m)", LorvaraReportHelper.FM(a.Fire_xi[0]), LorvaraReportHelper.FM(a.Fire_FibreSpan / 1000));
                tbl.AddRow("Reaction (kN)", LorvaraReportHelper.FM(a.Fire_Ri[0]), LorvaraReportHelper.FM(a.Fire_Ri[2])); // ---the right reaction is stored in a.fire_Ri[2]
            }
            else // multispan (double or >2)
            {
                tbl.ColWidths = new Double[] { 1.25, 1.25, 1.25, 1.25 };
                reportGenerator.AddCommonTable(tbl);

                if (a.spanType == a.stDOUBLEorCONTINUOUS)
                {
                    tbl.AddRow("", "LH Support", "Central Support", "RH Support");
                }
                else
                {
                    tbl.AddRow("", "LH Support", "1st Internal Support", "RH Support");
                }

                // Fire_xi[9] is the same station that the profile table labels as the central or
                // first internal support.
                tbl.AddRow("Location (m)", LorvaraReportHelper.FM(a.Fire_xi[0]), LorvaraReportHelper.FM(a.Fire_xi[9]), 
                    LorvaraReportHelper.FM(a.Fire_FibreSpan / 1000));

                // Reactions are read from Fire_Ri[0] to Fire_Ri[2] in left, middle, right order.
                tbl.AddRow("Reaction (kN)", LorvaraReportHelper.FM(a.Fire_Ri[0]), LorvaraReportHelper.FM(a.Fire_Ri[1]), LorvaraReportHelper.FM(a.Fire_Ri[2]));
            }
        }

        static private void nsPrintTableUF(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            // Writes two rows, support then span. The support row pairs Fire_UF2 with Max_mom, the
            // span row pairs Fire_UF1 with Min_mom, and each prints FAIL only above 1.
            reportGenerator.AddText("Support Reactions:");

            LorvaraCMFGDAOutput a = LorvaraReportHelper.GetAnalysisOutput(model);
            var tbl = new LorvaraTORVONIXCommonTable();
            tbl.ColWidths = new Double[] { 1.5, 1.0, 1.0, 1.0, 1.0, 1.0 };
            reportGenerator.AddCommonTable(tbl);
  
            tbl.AddRow("", "Location(m)", "Applied Moment (kNm)", "Moment Capacity (kNm)", "Unity Factor", "Remarks");
            //-----------
            String c0 = a.spanType == a.stDOUBLEorCONTINUOUS ? "Central Support" : "1st Int. Support";
            String c1 = LorvaraReportHelper.FM(a.Fire_xi[9]);
            // When Fire_UF2 is exactly 2.99, the applied moment cell shows N/A.
            String c2 = a.Fire_UF2 != 2.99 ? LorvaraReportHelper.FM(a.FibreMaxSupMom) : "N/A";
            // The capacity is divided by 1,000,000 for the kNm column.
            String c3 = LorvaraReportHelper.FM(a.Max_mom / 1000000);
            String c4 = LorvaraReportHelper.FM(a.Fire_UF2);
            String c5 = a.Fire_UF2 > 1 ? "FAIL" : "PASS";
            tbl.AddRow(c0, c1, c2, c3, c4, c5);
            //-----------
            c0 = "Span";
            c1 = LorvaraReportHelper.FM(a.FibreMaxSpanLoc);
            // The span row's N/A test also reads Fire_UF2.
            c2 = a.Fire_UF2 != 2.99 ? LorvaraReportHelper.FM(a.FibreMaxSpanMom) : "N/A";
            c3 = LorvaraReportHelper.FM(a.Min_mom / 1000000);
            c4 = LorvaraReportHelper.FM(a.Fire_UF1);
            c5 = a.Fire_UF1 > 1 ? "FAIL" : "PASS";
            tbl.AddRow(c0, c1, c2, c3, c4, c5);
        }
        /// <summary>
        /// Helper function to format doubles to string
        /// </summary>
        /// <param name="value"></param>
        /// <param name="unit"></param>
        /// <returns></returns>
        static private string Frm(double value, string unit)
        {
            // Joins the FM text and the unit with a single space, so Frm(x, "m") gives FM(x)
            // followed by " m".
            return String.Format("{0} {1}", LorvaraReportHelper.FM(value), unit);
        }

        static private string Frm(double value)
        {
            // The unitless overload, used in cells whose column header already states the unit.
            return String.Format("{0}", LorvaraReportHelper.FM(value));
        }
    }
}
