/*
 * Writes the construction-stage chapter of a deck report: the span, the loads, shear and web
 * crushing, bending, combined effects and deflection, in that order. Each section fetches the same
 * analysis output through LorvaraReportHelper.GetAnalysisOutput and only formats values that are
 * already computed, plus a few sums shown for display. The derived value ileff = (deck_Prop + 1) *
 * spanType picks the formula branch in several sections, and a two-span deck whose spans differ by
 * about 0.01 m or more gets its own rows. Numbers pass through the Frm helpers, so units and
 * rounding follow LorvaraReportHelper.FM.
 */
namespace TORVONIXReportGenerator.Builders.BS
{
    using System;
    using System.Linq;
    using Core;
    using TORVONIXAnalysisOutput;
    using TORVONIXDataModel;
    using Tables;
    using TORVONIXShared;

    class LorvaraCMFBSConstructionStage
    {
        /// <summary>
        /// Prefix for a continuation cell that holds a working line or a result, so it reads as "=
        /// value".
        /// </summary>
        static string eq = "= ";

        /// <summary>
        /// Prints nothing unless the model is analysed and both the full-output and
        /// construction-stage options are on. The sections are then written after a page break, in
        /// the fixed order below, under heading 8.
        /// </summary>
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            if (!model.IsAnalysed() || !LorvaraReportHelper.Options.PrintingFullOutput || !LorvaraReportHelper.Options.PrintingConsStage)
                return;
            reportGenerator.AddPageBreak(BreakLocation.Start, false);
            reportGenerator.AddHeader1("8.Construction Stage");
            PrntEffectiveSpanData(reportGenerator, model);
            PrntLoadingsData(reportGenerator, model);
            PrntShearResistanceCheck(reportGenerator, model);
            PrntBendingCheck(reportGenerator, model);
            PrntCombinedEffectsCheck(reportGenerator, model);
            PrntDeflectionCheck(reportGenerator, model);
        }

        /// <summary>
        /// The effective span Le is printed from res.deck_leff and is not worked out here. The two
        /// candidate values are shown beside it so the reader can see which one governs.
        /// </summary>
        static void PrntEffectiveSpanData(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var res = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Span");

            // The note appears only for a two-span deck whose spans differ by at least 0.01 m.
            // Equal or near-equal spans get no note.
            if (res.spanType == 2 && Math.Abs(res.span1-res.span2)>=0.01)
            {
                reportGenerator.AddText("Note: Critical span is longer span");
            }
            if(true)
            {
                var table = new LorvaraTORVONIXCommonTable();
                table.ColWidths = LorvaraReportHelper.GetWidths(3);
                table.AddRow("Effective span Le, is the smaller of", "");
                table.AddRow("1) c/c of supports", Frm(res.span, "m"));
                // deck_h is divided by 1000 so that a depth in millimetres can be added to a clear
                // span in metres. For example, 2.9 m + 60/1000 gives 2.96 m on the next row.
                table.AddRow("2) clear span + deck depth", eq + Frm(res.deck_clearSpan) + "  +  " + Frm(res.deck_h) + "/ 1000 ");
                table.AddRow("", "= " + Frm(res.deck_clearSpan + res.deck_h / 1000.0, "m"));
                table.AddRow("Therefore Le", Frm(res.deck_leff, "m"));
                reportGenerator.AddCommonTable(table);
            }          
        }


        /// <summary>
        /// Each factored cell is its unfactored value times psf_dead for permanent loads, or times
        /// psf_live for the construction live load.
        /// </summary>
        static void PrntLoadingsData(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var res = LorvaraReportHelper.GetAnalysisOutput(model);
            
            reportGenerator.AddHeader2("• Loadings");

            var loadTable = new LorvaraTORVONIXCommonTable();
            loadTable.ColWidths = new double[] { 2.25, 1.5, 1.50 };
            loadTable.AddRow("", "Unfactored (kN/m²)", "Factored (kN/m²)");
            loadTable.AddRow("Decking", Frm(res.lLoad_dld), Frm(res.lLoad_dld * res.psf_dead));
            // The wet concrete row leaves out the ponding allowance lLoad_dlcp, which gets a row
            // of its own below, so the allowance is not counted twice.
            loadTable.AddRow("Slab concrete (wet)", Frm((res.lLoad_dlcW-res.lLoad_dlcp)), Frm((res.lLoad_dlcW - res.lLoad_dlcp) * res.psf_dead));
            loadTable.AddRow("Reinforcement", Frm(res.lLoad_reinft), Frm(res.lLoad_reinft * res.psf_dead));
            loadTable.AddRow("Additional slab due to ponding", Frm(res.lLoad_dlcp), Frm(res.lLoad_dlcp * res.psf_dead));
            loadTable.AddRow("Construction live load", Frm(res.lLoad_ilc), Frm(res.lLoad_ilc * res.psf_live));

            // ileff is the derived value that selects the branches in later sections too. With
            // deck_Prop = 0, spanType 1 gives 1 and spanType 2 gives 2. Any value above 1 adds the
            // adjacent-span row.
            double ileff = (res.deck_Prop + 1) * res.spanType;
            if (ileff > 1)
            {
                // The adjacent-span row shows one third of the construction load. It is not
                // included in the total below.
                loadTable.AddRow("Construction load (adjacent span(s))", Frm(res.lLoad_ilc/3.0), Frm(res.psf_live * res.lLoad_ilc / 3.0));
            }
            var pdl = res.psf_dead * res.lLoad_dld;
            // pdla equals the wet concrete row plus the reinforcement row. Worked example with
            // psf_dead 1.4, psf_live 1.6, dld 0.1, dlcW 2.6, dlcp 0.2, reinft 0.1 and ilc 1.5: pdl
            // = 0.14, pdla = 1.4 * 2.5 = 3.5, pdlp = 0.28, pd = 2.4, so pd1 = 6.32 kN/m².
            var pdla = res.psf_dead * (res.lLoad_dlcW + res.lLoad_reinft - res.lLoad_dlcp);
            var pdlp = res.psf_dead * res.lLoad_dlcp;
            var pd = res.psf_live*res.lLoad_ilc;
            var pd1 = pdl + pdla + pdlp + pd;
            if (true)
            {
                loadTable.AddRow("Total factored load (maximum)", eq + string.Format("{0} + {1}+ {2} + {3}", LorvaraReportHelper.FM(pdl), LorvaraReportHelper.FM(pdla), LorvaraReportHelper.FM(pdlp), LorvaraReportHelper.FM(pd)));
                loadTable.AddRow("", eq + Frm(pd1,"kN/m²"));
            }
            reportGenerator.AddCommonTable(loadTable);         
        }

        static void PrntShearResistanceCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var res = LorvaraReportHelper.GetAnalysisOutput(model);
            
            reportGenerator.AddHeader2("• Shear Resistance Check (BS 5950-6 Clause 5.4)");

            var table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            // For a two-span deck with unequal spans, the applied shear is shown as the end
            // reaction of the longer span minus the total factored UDL times Le. The value after
            // "=" comes from cs_VaM.
            if (res.spanType == 2 && Math.Abs(res.span1 - res.span2) >= 0.01)
            {
                table.AddRow("End reaction (longer span)", Frm(res.cs_RLM, "kN/m"));
                var exp = eq + string.Format("{0} - {1} *{2}", LorvaraReportHelper.FM(res.cs_RLM), LorvaraReportHelper.FM(res.cs_udlT), LorvaraReportHelper.FM(res.deck_leff));
                table.AddRow("Applied shear", exp);
                table.AddRow("", eq + Frm(res.cs_VaM, "kN/m"));
            }
            else
            {
                // ileff picks the coefficient set for single (1), double (2) or three-or-more (3+)
                // spans. If ileff is below 1 or falls between the whole numbers, none of the
                // branches runs and exp stays null.
                double ileff = (res.deck_Prop + 1) * res.spanType;
                string exp = null;
                if (ileff == 1)
                {
                    exp = eq + string.Format("[ 0.5 * ( {0} + {1} + {2} + {3} ) + 1.5 *{4} / 3 ] * {5}",
                        res.lLoad_dld * res.psf_dead,
                        LorvaraReportHelper.FM((res.lLoad_dlcW - res.lLoad_dlcp) * res.psf_dead),
                        LorvaraReportHelper.FM(res.lLoad_reinft * res.psf_dead),
                        LorvaraReportHelper.FM(res.lLoad_dlcp * res.psf_dead),
                        LorvaraReportHelper.FM(res.lLoad_ilc * res.psf_live),
                        LorvaraReportHelper.FM(res.deck_leff));
                }
                else if (ileff == 2)
                {
                    exp = string.Format(eq+"[ 1.25 * ({0} + {1} + {2} + {3} ) + 2.5 * {4} / 3 ] * {5} / 2",
                        LorvaraReportHelper.FM(res.lLoad_dld * res.psf_dead),
                        LorvaraReportHelper.FM((res.lLoad_dlcW - res.lLoad_dlcp) * res.psf_dead),
                        LorvaraReportHelper.FM(res.lLoad_reinft * res.psf_dead),
                        LorvaraReportHelper.FM(res.lLoad_dlcp * res.psf_dead),
                        LorvaraReportHelper.FM(res.lLoad_ilc * res.psf_live),
                         LorvaraReportHelper.FM(res.deck_leff));
                }
                else if (ileff >= 3)
                {
                    exp = eq+string.Format("[ 1.0 * {0} + 1.2 * ( {1} + {2} + {3} ) + 2.5 * {4} / 3 ] * {5} / 2",
                     LorvaraReportHelper.FM(res.lLoad_dld * res.psf_dead),
                     LorvaraReportHelper.FM((res.lLoad_dlcW - res.lLoad_dlcp) * res.psf_dead),
                     LorvaraReportHelper.FM(res.lLoad_reinft * res.psf_dead),
                     LorvaraReportHelper.FM(res.lLoad_dlcp * res.psf_dead),
                     LorvaraReportHelper.FM(res.lLoad_ilc * res.psf_live),
                     LorvaraReportHelper.FM(res.deck_leff));
                }

                // Whichever branch ran, the applied shear value shown here is the precomputed
                // res.Va1.
                table.AddRow("Applied shear", Frm(res.Va1, "kN/m"));
            }
            table.AddRow("Web shear resistance, Pv", Frm(res.cs_Vr, "kN/m"));
            // The unity factor objects come from the analysis. The helpers decide the limit text
            // and the pass/fail cell.
            table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(res.DeckVerticalShearUF), LorvaraReportHelper.Passed(res.DeckVerticalShearUF));

            reportGenerator.AddHeader2("• Web Crushing Resistance Check (BS 5950-6 Clause 5.3)");
            table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            // Web crushing compares the support reaction cs_Va with the crushing resistance cs_Pw.
            // This is separate from the shear check above.
            table.AddRow("Applied reaction", Frm(res.cs_Va, "kN/m"));
            table.AddRow("Web crushing resistance, Pw", Frm(res.cs_Pw, "kN/m"));
            table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(res.DeckWebCrushingUF), LorvaraReportHelper.Passed(res.DeckWebCrushingUF));         
        }

        static void PrntBendingCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var res = LorvaraReportHelper.GetAnalysisOutput(model);
                   
            reportGenerator.AddHeader2("• Bending Resistance Check");

            double ileff = (res.deck_Prop + 1) * res.spanType;
            // The redistribution note appears for every continuous case (ileff other than 1) whose
            // redistribution percentage cs_pdist is non-zero.
            if (ileff != 1 && res.cs_pdist != 0)
            {
                reportGenerator.AddText("*** Note: A " + $"{res.cs_pdist}" + "% redistribution of hogging moment is taken based on equilibrium of the continuous decking as the sagging moment does not exceed the design resistance");
            }
            var table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            table.AddRow("Sagging:");      
            // stDOUBLEorCONTINUOUS is compared with spanType, and spans must differ by more than
            // 0.01 m. In this case the location of the peak sagging moment from the support is
            // printed rather than a coefficient formula.
            if(res.spanType==res.stDOUBLEorCONTINUOUS && Math.Abs(res.span1-res.span2)>0.01)
            {
                table.AddRow("Max applied moment is at ", Frm(res.cs_xmP) + " m from support in longer span", "");
                table.AddRow("Max applied moment", Frm(res.cs_Map, "kNm/m"));
            }
            else
            {
                string exp=null;
                // Coefficients follow ileff: 1/8 for a single span, 0.07 and 0.096 for two spans,
                // 0.08 and 0.094 for three or more. Every branch ends at the same precomputed
                // cs_Map.
                if (ileff == 1)
                {
                    exp = string.Format("[0.125 * ( {0} + {1} + {2} + {3} ) + 0.125 * {4} ] * {5} ^ 2",
                        res.lLoad_dld*res.psf_dead,
                        (res.lLoad_dlcW-res.lLoad_dlcp)*res.psf_dead,
                        res.lLoad_reinft*res.psf_dead,
                        res.lLoad_dlcp*res.psf_dead,
                        res.lLoad_ilc*res.psf_live,
                        res.deck_leff);
                   
                }
                else if(ileff==2)
                {
                    exp = string.Format("[ 0.07 * {0} + 0.096 * ( {1} + {2} + {3} ) + 0.096 * {4}  ] * {5} ^ 2",
                        LorvaraReportHelper.FM(res.lLoad_dld * res.psf_dead),
                        LorvaraReportHelper.FM((res.lLoad_dlcW - res.lLoad_dlcp) * res.psf_dead),
                        LorvaraReportHelper.FM(res.lLoad_reinft * res.psf_dead),
                        LorvaraReportHelper.FM(res.lLoad_dlcp * res.psf_dead),
                        LorvaraReportHelper.FM(res.lLoad_ilc * res.psf_live),
                        LorvaraReportHelper.FM(res.deck_leff));
                }
                else if(ileff>=3)
                {
                    exp = string.Format("[ 0.08 * {0} + 0.094 * ( {1} + {2} + {3} ) + 0.094 * {4}  ] * {5} ^ 2",
                            LorvaraReportHelper.FM(res.lLoad_dld * res.psf_dead),
                            LorvaraReportHelper.FM((res.lLoad_dlcW - res.lLoad_dlcp) * res.psf_dead),
                            LorvaraReportHelper.FM(res.lLoad_reinft * res.psf_dead),
                            LorvaraReportHelper.FM(res.lLoad_dlcp * res.psf_dead),
                            LorvaraReportHelper.FM(res.lLoad_ilc * res.psf_live),
                            LorvaraReportHelper.FM(res.deck_leff));
                }
                table.AddRow("Max applied moment", Frm(res.cs_Map, "kNm/m"));
            }
            table.AddRow("Moment resistance", Frm(res.cs_MrP, "kNm/m"));
            table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(res.ufs_aaP), LorvaraReportHelper.Passed(res.ufs_aaP));

            // Hogging exists only over internal supports, so this block is skipped for a single
            // span (ileff below 2).
            if (ileff >= 2)
            {
                table.AddRow("Hogging:");  

                if (res.spanType == res.stDOUBLEorCONTINUOUS && Math.Abs(res.span1 - res.span2) > 0.01)
                {
                    var le = res.deck_leff;
                    // net_le is the shorter span stretched by however much Le exceeds the longer
                    // span. For spans 3.0 m and 2.5 m with Le 3.1 m, net_le = 2.5 + 0.1 = 2.6 m,
                    // giving ls = 3.1 m and lsh = 2.6 m.
                    var net_le = Math.Min(res.span1, res.span2) + (le - Math.Max(res.span1, res.span2));
                    var ls = Math.Max(le, net_le);
                    var lsh = Math.Min(le, net_le);
                    // On the second span, two thirds of the factored construction live load is
                    // taken off the total UDL. Only the reduced third remains there, matching the
                    // one-third adjacent-span load in the loadings table.
                    var velend = res.cs_udlT - 2 * res.lLoad_ilc * res.psf_live / 3;
                    // This is the two-span support moment from the three-moment equation, M = (w1
                    // L1³ + w2 L2³) / (8 (L1 + L2)), with the full load on the longer effective
                    // span. The result printed after it is cs_Man from the analysis.
                    var exp = string.Format("( {0} * {1} ^ 3 + {2} * {3} ^ 3 ) / 8 / ( {4} + {5} )",
                        LorvaraReportHelper.FM(res.cs_udlT), LorvaraReportHelper.FM(ls), LorvaraReportHelper.FM(velend), LorvaraReportHelper.FM(lsh), LorvaraReportHelper.FM(ls), LorvaraReportHelper.FM(lsh));
                    table.AddRow("Max applied moment", eq + exp);
                    table.AddRow("", eq + Frm(res.cs_Man, "kNm/m"));
                }
                else
                {
                    table.AddRow("Applied moment", Frm(res.cs_ManW, "kNm/m"));
                }
                table.AddRow("Moment resistance", Frm(res.cs_MrN, "kNm/m"));
                table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(res.ufs_aaN), LorvaraReportHelper.Passed(res.ufs_aaN));
            }
                   
        }

        static void PrntCombinedEffectsCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var res = LorvaraReportHelper.GetAnalysisOutput(model);
            // Combined checks need an internal support, so the whole section is left out when
            // ileff is below 2.
            double ileff = (res.deck_Prop + 1) * res.spanType;
            if (ileff < 2)
                return;
            reportGenerator.AddHeader2("• Combined Effects");

            reportGenerator.AddHeader2("Bending and Web Crushing (BS 5950-6, Clause 5.5.1)");
            if (ileff != 1 && res.cs_pdist != 0)
            {
                reportGenerator.AddText("*** Note: A " + $"{res.cs_pdist}" + "% redistribution of hogging moment is taken based on equilibrium of the continuous decking as the sagging moment does not exceed the design resistance");
            }
            var exp = string.Format("{0} / {1} + {2}/ {3}",
                LorvaraReportHelper.FM(res.cs_VaW), LorvaraReportHelper.FM(res.cs_Pw), LorvaraReportHelper.FM(res.cs_ManW), LorvaraReportHelper.FM(res.cs_MrN));
            // This unity factor is worked out here, not read from the analysis: reaction over
            // crushing resistance plus hogging moment over hogging resistance. For example, 0.5 +
            // 0.6 gives 1.1 against the 1.25 limit set next. If cs_Pw or cs_MrN is zero, double
            // division gives infinity or NaN rather than throwing.
            var uf = new LorvaraTORVONIXUnityFactorOutput("uf_Comb", res.cs_VaW / res.cs_Pw + res.cs_ManW / res.cs_MrN, LorvaraTORVONIXUnityFactorType.EofE);
            uf.Limit = 1.25;
            var table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            table.AddRow("UNITY FACTOR", eq + exp);
            table.AddRow("", eq + LorvaraReportHelper.UFLimitFormat(uf), LorvaraReportHelper.Passed(uf));

            reportGenerator.AddHeader2("Bending and Shear (BS 5950-6 Clause 5.5.2)");
            if (res.cs_pdist != 0)
            {
                reportGenerator.AddText("*** Note: A " + $"{res.cs_pdist}" + "% redistribution of hogging moment is taken based on equilibrium of the continuous decking as the sagging moment does not exceed the design resistance");
            }
            string interaction = "";
            // The shear term in the interaction depends on the case. Unequal two spans use cs_VaM
            // with cs_Man, ileff 2 uses Va3, and every other case uses Va1. The printed unity
            // factor is always the analysis value MomentShearInteractionUF.
            if(res.spanType==res.stDOUBLEorCONTINUOUS && Math.Abs(res.span1-res.span2)>0.01)
            {
                interaction= string.Format("( {0} / {1} )^2 + ( {2} / {3} )^2",
                LorvaraReportHelper.FM(res.cs_VaM), LorvaraReportHelper.FM(res.cs_Vr), LorvaraReportHelper.FM(res.cs_Man), LorvaraReportHelper.FM(res.cs_MrN));
            }
            else
            {
                if (ileff == 2)
                {
                    interaction = string.Format("( {0} / {1} )^2 + ( {2} / {3} )^2",
                    LorvaraReportHelper.FM(res.Va3), LorvaraReportHelper.FM(res.cs_Vr), LorvaraReportHelper.FM(res.cs_ManW), LorvaraReportHelper.FM(res.cs_MrN));
                }
                else
                {
                    interaction = string.Format("( {0} / {1} )^2 + ( {2} / {3} )^2",
                      LorvaraReportHelper.FM(res.Va1), LorvaraReportHelper.FM(res.cs_Vr), LorvaraReportHelper.FM(res.cs_ManW), LorvaraReportHelper.FM(res.cs_MrN));
                }
            }
            
            table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            table.AddRow("UNITY FACTOR", eq + interaction);
            table.AddRow("", eq + LorvaraReportHelper.UFLimitFormat(res.MomentShearInteractionUF), LorvaraReportHelper.Passed(res.MomentShearInteractionUF));

            // Uplift rows appear only for unequal two spans. A negative cs_RcUP is printed as the
            // uplift force. Zero or a positive value prints NONE.
            if (res.spanType == res.stDOUBLEorCONTINUOUS && Math.Abs(res.span1 - res.span2) > 0.01)
            {
                table.AddRow("UPLIFT :");
                if(res.cs_RcUP<0)
                {
                    table.AddRow("Uplift force", Frm(res.cs_RcUP, "kN/m"));
                }
                else
                {
                    table.AddRow("Uplift force", "NONE");
                }
            }
        }

        static void PrntDeflectionCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var res = LorvaraReportHelper.GetAnalysisOutput(model);
          
            reportGenerator.AddHeader2("• Deflection Check (BS 5950-6 Clause 5.6)");
            reportGenerator.AddText("Allowable deflection is the lesser of ");
            var table = new LorvaraTORVONIXCommonTable();
            table.ColWidths = new double[]{ 4.0, 2.0 };
            reportGenerator.AddCommonTable(table);
            // The span ratio is turned into millimetres: Le 3.0 m with a limit of 180 gives 3000 /
            // 180 = 16.67 mm. If lLoad_cdLnP is zero, the row shows infinity.
            table.AddRow("1) Effective span / deflection limit without ponding", Frm(res.deck_leff * 1000.0 / res.lLoad_cdLnP, "mm"));
            table.AddRow("2) Deflection limit without ponding, absolute maximum value ", Frm(res.lLoad_cdLAnP, "mm"));
            table.AddRow("3) Slab depth / 10 ", Frm(res.slab_h / 10.0, "mm"));
            // This test uses exact inequality of the two spans, unlike the 0.01 m tolerance used
            // elsewhere in this file.
            if (res.spanType == 2 && res.span1 != res.span2)
            {
                reportGenerator.AddText("Max deflection is at " + Frm(res.cs_xmP, "m") + " from support in longer span.");
            }

            table = new LorvaraTORVONIXCommonTable();
            table.ColWidths = LorvaraReportHelper.GetWidths(2);
            // A report expression colours the second column. Single quotes are swapped for the
            // double quotes the expression needs, and only the text SATISFACTORY turns blue. Every
            // other verdict, such as CONSIDER PONDING, shows red.
            table.ColorExpressions[1] = Expression.ReplaceSingleQuoteWithDoubleQuote("=Iif(Fields!Col1.Value = 'SATISFACTORY', 'Blue', 'Red')");
            table.TextAligns[1] = TextAlign.Right;
            reportGenerator.AddCommonTable(table);
            // The unity factor is the self-weight deflection over the critical no-ponding limit.
            // Its Passed flag picks both the ≤ or > sign and the verdict text.
            var ufDef1 = new LorvaraTORVONIXUnityFactorOutput("uf_cs_def1", res.cs_def1 / res.lLoad_cdLnPcrit);
            var satisfied = ufDef1.Passed;
            var inqsym = satisfied ? " ≤ " : " > ";
            table.AddRow($"Max self weight deflection = {LorvaraReportHelper.FM(res.cs_def1)} mm {inqsym} {LorvaraReportHelper.FM(res.lLoad_cdLnPcrit)} mm (UF={LorvaraTORVONIXSharedFun.UFFrmt(ufDef1.Value)})", satisfied ? "SATISFACTORY" : "CONSIDER PONDING");     
            
            // The ponding limits are printed only when the self-weight deflection strictly exceeds
            // the no-ponding limit. This is tested directly on the two values, not through ufDef1.
            if (res.cs_def1 > res.lLoad_cdLnPcrit)
            {
                reportGenerator.AddText("Allowable deflection including ponding is the lesser of");
                table = new LorvaraTORVONIXCommonTable();
                table.ColWidths = new double[] { 4d, 2d };
                reportGenerator.AddCommonTable(table);
                table.AddRow("1) Effective span / construction stage deflection limit", Frm(res.deck_leff * 1000.0 / res.lLoad_cdL, "mm"));
                table.AddRow("2) Construction stage deflection limit, absolute maximum value", Frm(res.lLoad_cdLA, "mm"));

                table = new LorvaraTORVONIXCommonTable();
                table.ColWidths = LorvaraReportHelper.GetWidths(2);
                table.ColorExpressions[1] = Expression.ReplaceSingleQuoteWithDoubleQuote("=Iif(Fields!Col1.Value = 'SATISFACTORY', 'Blue', 'Red')");
                table.TextAligns[1] = TextAlign.Right;
                reportGenerator.AddCommonTable(table);
                // The second check uses the deflection cs_def, which includes ponding, against the
                // ponding-stage limit lLoad_cdLPcrit. Failing it reports UNSATISFACTORY.
                var ufDef = new LorvaraTORVONIXUnityFactorOutput("uf_cs_def", res.cs_def / res.lLoad_cdLPcrit);
                satisfied = ufDef.Passed;
                var inqsym1 = satisfied ? " ≤ " : ">";
                table.AddRow($"Max self weight deflection = {LorvaraReportHelper.FM(res.cs_def)} mm {inqsym1} {LorvaraReportHelper.FM(res.lLoad_cdLPcrit)} mm (UF={LorvaraTORVONIXSharedFun.UFFrmt(ufDef.Value)})", satisfied ? "SATISFACTORY" : "UNSATISFACTORY");            
            }       
        }
    
        /// <summary>
        /// Appends the unit after the value, separated by one space, e.g. "3.10 m" if FM rounds to
        /// two places.
        /// </summary>
        static string Frm(double value, string unit)
        {
            return $"{LorvaraReportHelper.FM(value)} {unit}";
        }

        /// <summary>
        /// Same formatting with no unit, for cells that carry their unit in the header or in a
        /// formula.
        /// </summary>
        static string Frm(double value)
        {
            return $"{LorvaraReportHelper.FM(value)}";
        }

    }
}
