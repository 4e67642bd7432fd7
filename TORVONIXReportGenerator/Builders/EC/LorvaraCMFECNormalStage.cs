/*
 * Writes the normal-stage section of the slab design report from the model's analysis results.
 * Build checks whether the section applies and then calls the print methods in a fixed order, so
 * that order is the order of the subsections in the report. Each print method fetches the analysis
 * output again, writes a heading, hands a table to the generator and then fills its rows. Most
 * figures are printed as computed by the analysis, but a few ratios, spans and limits are worked
 * out here from those results. The two Frm overloads and the static eq prefix are the only helpers
 * shared by every check.
 */
using System;
using TORVONIXAnalysisOutput;
using TORVONIXDataModel;
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;

namespace TORVONIXReportGenerator.Builders.EC
{
    internal class LorvaraCMFECNormalStage
    {
        /// <summary>
        /// Prefix for rows that continue a formula. It is static and not readonly, so any
        /// assignment to it would change every later row in every check.
        /// </summary>
        private static string eq = "= ";

        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            // Returns before the page break, so nothing at all is written unless the model is
            // analysed, the profile is not permanent shuttering, and both the full-output and
            // normal-stage options are on.
            if (!(model.IsAnalysed() && model.ProfileData.PermanentShuttering != TORVONIXShared.DataStructure.LorvaraTORVONIXPermanentShuttering.Yes && LorvaraReportHelper.Options.PrintingFullOutput && LorvaraReportHelper.Options.PrintingNormalStage)) return;
            reportGenerator.AddPageBreak(BreakLocation.Start, false);
            reportGenerator.AddHeader1("9.Normal Stage");
            // Each call appends to the same generator, so changing this order reorders the report.
            PrntSpanData(reportGenerator, model);
            PrntLoadingsData(reportGenerator, model);
            PrntShearResistanceCheck(reportGenerator, model);
            PrntBendingResistanceCheck(reportGenerator, model);
            PrntFireResistanceCheck(reportGenerator, model);
            PrntDeflectionCheck(reportGenerator, model);
            DynamicSensitivityCheck(reportGenerator, model);
        }

        private static void PrntSpanData(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var g = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Effective Composite Span");
            var table = new LorvaraTORVONIXCommonTable();
            // Four widths are set although each row below supplies only two cells.
            table.ColWidths = new double[] { 3, 3, 0, 0 };
            reportGenerator.AddCommonTable(table);
            {
                table.AddRow("Effective span Le, is the smaller of", "");
                table.AddRow("1) c/c of supports", Frm(g.span, "m"));
                // Slab depth and centroid depth are in millimetres and the clear span is in
                // metres, hence the division by 1000. For example, a clear span of 3.0 m, a depth
                // of 150 and a yp of 30 give 3.0 + 0.15 - 0.03 = 3.12 m on the next row.
                table.AddRow("2) clear span + slab overall depth - depth to centroid (yp)", Frm(g.deck_clearSpan) + "  +  " + Frm(g.slab_h) + "/ 1000   -  " + Frm(g.deck_yp) + "/ 1000 ");
                table.AddRow("", Frm(g.deck_clearSpan + g.slab_h / 1000.0 - g.deck_yp / 1000.0, "m"));
                // The chosen Le is read from slab_Leff in the analysis and is not taken here as
                // the minimum of the two rows above.
                table.AddRow("Therefore Le", "= " + Frm(g.slab_Leff, "m"));
            }
        }

        private static void PrntLoadingsData(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var g = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Actions (Unfactored)");
            var table2 = new LorvaraTORVONIXCommonTable();
            table2.ColWidths = new double[] { 3, 1.5, 1.5 };
            reportGenerator.AddCommonTable(table2);
            {
                // Permanent actions add the profile, concrete and reinforcement loads. The
                // variable row below has no unit appended.
                table2.AddRow("Permanent (Profile, Concrete, Reinforcement)", Frm(g.lLoad_dld + g.lLoad_dlcD + g.lLoad_reinft, "kN/m²"));
                table2.AddRow("Variable (Imposed, Partition)", Frm(g.lLoad_ilo + g.lLoad_ilp));
                table2.AddRow("Superimposed Permanent (Ceiling, Services, Screed, Finishes)", Frm(g.lLoad_scs + g.lLoad_sfi + g.lLoad_ssd, "kN/m²"));
                // The total adds all eight components, variable actions included, so it is the sum
                // of the three rows above.
                table2.AddRow("Total", Frm(g.lLoad_ilo + g.lLoad_ilp + g.lLoad_dld + g.lLoad_dlcD + g.lLoad_reinft + g.lLoad_scs + g.lLoad_sfi + g.lLoad_ssd, "kN/m²"));
            }
            reportGenerator.AddHeader2("• Combination of Actions");
            reportGenerator.AddText("Note: The load combination for the ULS verification is the least favourable of the following, as defined in EN 1990 § 6.4.3.2 (6.10a) and (6.10b).");
            reportGenerator.AddText("Note: The load combinations for the SLS verification are the characteristic load combination as defined in EN 1990 § 6.5.3.");
        }

        private static void PrntShearResistanceCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var g = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Shear Resistance Check");
            LorvaraTORVONIXCommonTable table;
            string row1, row2;
            // The shear bond block is printed only when the longitudinal shear method is 1. For
            // any other value the report moves straight on to vertical shear.
            if (g.deck_LongShearMeth == 1)
            {
                reportGenerator.AddHeader2("Shear Bond (BS EN 1994-1-1 Clause 9.7.3)");
                table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
                {
                    table.AddRow("Shear span", Frm(g.ns_Lv, "m"));
                    table.AddRow("Applied bond shear ", Frm(g.ns_Vas, "kN/m"));
                    if (!double.IsNaN(g.ns_VS))
                    {
                        // This string only shows the bond resistance expression with the values
                        // filled in. The printed result is ns_VS from the analysis and is not
                        // evaluated from this text.
                        string expr14083 = string.Format("(1000*{0}/{1})*[{2}*{3}/(1000*[{4}*1000])+{5}]/1000", new object[]
                        {
                            LorvaraReportHelper.FM(g.VertShear_dp),
                            LorvaraReportHelper.FM(g.Europsf_gamma_VS),
                            LorvaraReportHelper.FM(g.deck_Mr),
                            LorvaraReportHelper.FM(g.deck_ap),
                            LorvaraReportHelper.FM(g.ns_Lv),
                            LorvaraReportHelper.FM(g.deck_Kr)
                        });
                        table.AddRow("Bond resistance", eq + expr14083);
                        table.AddRow("", eq + Frm(g.ns_VS, "kN/m"));
                    }
                    else
                    {
                        // When the resistance is NaN, the N/A note goes into the body text, not
                        // into the table.
                        reportGenerator.AddText("Bond resistance = N/A");
                    }
                    // The unity factor has its own NaN test, so its row does not depend on whether
                    // the resistance row above was printed.
                    if (!double.IsNaN(g.SlabShearBondUF.Value))
                    {
                        table.AddRow("UNITY FACTOR", eq + string.Format("{0}/{1}", LorvaraReportHelper.FM(g.ns_Vas), LorvaraReportHelper.FM(g.ns_VS)));
                        table.AddRow("", eq + LorvaraReportHelper.UFLimitFormat(g.SlabShearBondUF), LorvaraReportHelper.Passed(g.SlabShearBondUF));
                    }
                    else
                    {
                        table.AddRow("UNITY FACTOR", "N/A");
                    }
                }
            }
            reportGenerator.AddHeader2("Vertical Shear (BS EN 1992-1-1 Clause 6.2.2)");
            table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            table.AddRow("Maximum applied shear", Frm(g.ns_Va, "kN/m"));
            // Two candidate resistances are shown as text. Only ns_Vr, the analysis result, is
            // printed as the governing value.
            row1 = string.Format("1. ({0} * {1} * {2}) / 1000 + {3}", LorvaraReportHelper.FM(g.VertShear_nu_min),
                                                                LorvaraReportHelper.FM(g.VertShear_bw),
                                                                LorvaraReportHelper.FM(g.VertShear_dp),
                                                                LorvaraReportHelper.FM(g.deck_Pw));
            row2 = string.Format("2. ({0} * {1} * (100 * {2} * {3})^(1/3) * {4} * {5}) / 1000 + {6}", LorvaraReportHelper.FM(g.VertShear_C_Rdc),
                                                                                        LorvaraReportHelper.FM(g.VertShear_k),
                                                                                        LorvaraReportHelper.FM(g.VertShear_rho_l),
                                                                                        LorvaraReportHelper.FM(g.slab_fck),
                                                                                        LorvaraReportHelper.FM(g.VertShear_bw),
                                                                                        LorvaraReportHelper.FM(g.VertShear_dp),
                                                                                        LorvaraReportHelper.FM(g.deck_Pw));
            // This table has no NaN guard, so the vertical shear rows are always printed.
            table.AddRow("Vertical shear resistance is the greater of:");
            table.AddRow("", row1);
            table.AddRow("", row2);
            table.AddRow("", eq + Frm(g.ns_Vr, "kN/m"));
            table.AddRow("UNITY FACTOR", eq + string.Format("{0}/{1}", LorvaraReportHelper.FM(g.ns_Va), LorvaraReportHelper.FM(g.ns_Vr)));
            table.AddRow("", eq + LorvaraReportHelper.UFLimitFormat(g.SlabVerticalShearUF), LorvaraReportHelper.Passed(g.SlabVerticalShearUF));

            reportGenerator.AddHeader2("Punching Shear (BS EN 1994-1-1 Clause 9.7.6)");
            // A zero punching unity factor is read as meaning that no concentrated loads exist,
            // and then no table is written.
            if (g.SlabShearPunchUF.Value == 0)
            {
                reportGenerator.AddText("N/A - no concentrated loads have been applied");
            }
            else
            {
                table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
                table.AddRow("Critical load for punching shear", g.punch_failLoad);
                table.AddRow("At the critical concentrated load: ");
                table.AddRow("Area of perimeter of concentrated load ", Frm(g.punch_ShearA_conc, "mm²"));
                table.AddRow("Area of control perimeter ", Frm(g.punch_ShearA_control, "mm²"));
                // The printed resistance is the stress of the perimeter that governs the resistance.
                table.AddRow("Punching shear resistance ", Frm(g.punch_nu_Rdc * g.punch_ShearA_control <= g.punch_nu_Rdmax * g.punch_ShearA_conc ? g.punch_nu_Rdc : g.punch_nu_Rdmax, "N/mm²"));
                table.AddRow("Punching load ", Frm(g.punch_punchVMax, "kN"));
                table.AddRow("Applied punching shear resistance ", Frm(g.punch_punchVdes, "kN"));
                table.AddRow("UNITY FACTOR", eq + LorvaraReportHelper.UFLimitFormat(g.SlabShearPunchUF), LorvaraReportHelper.Passed(g.SlabShearPunchUF));
            }
        }

        private static void PrntBendingResistanceCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var g = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Bending Resistance Check (BS EN 1994-1-1 Clause 9.7.2)");
            var table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            {
                table.AddRow("Applied bending moment", Frm(g.ns_Map, "kNm/m"), "");
                table.AddRow("Depth of concrete stress block", Frm(g.deck_dc, "mm"), "");
                table.AddRow("Lever arm ", Frm(g.deck_z, "mm"));
                table.AddRow("Compression in concrete ", Frm(g.deck_Fcon, "kN/m"));
                table.AddRow("Moment Resistance ", Frm(g.ns_MrP, "kNm/m"));
                table.AddRow("UNITY FACTOR", eq + string.Format("{0}/{1}", LorvaraReportHelper.FM(g.ns_Map), LorvaraReportHelper.FM(g.ns_MrP)));
                table.AddRow("", eq + LorvaraReportHelper.UFLimitFormat(g.SlabBendingUF), LorvaraReportHelper.Passed(g.SlabBendingUF));
            }
        }

        private static void PrntFireResistanceCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var g = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Fire Resistance Check");
            var table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            {
                table.AddRow("Effective span in fire is the greater of", "");
                // Support width is in millimetres and the span is in metres. With a 6.0 m span and
                // a 100 mm support, row 1 is 5.9 m and row 2 is 5.85 m, so 5.9 m is used.
                table.AddRow("1) L - support width ", Frm(g.span - g.supwidth / 1000.0, "m"));
                table.AddRow("2) L -150 ", Frm(g.span - 0.150, "m"));
                // The greater value is recomputed here and is not read back from the analysis.
                table.AddRow("Therefore effective span in fire", Frm(Math.Max(g.span - g.supwidth / 1000.0, g.span - 0.150), "m"));
                table.AddRow("Fire total UDL", Frm(g.out_Fire_total_UDL, "kN/m²"));
                table.AddRow("Fire free moment", Frm(g.fire_Ma, "kNm/m"));
                // The sagging resistance gets its own row only when it differs from the total
                // resistance. Otherwise one total row stands for both.
                if (g.fire_Mr != g.fire_Msag)
                {
                    table.AddRow("Moment resistance", Frm(g.fire_Msag, "kNm/m"));
                    table.AddRow("Total moment resistance ", Frm(g.fire_Mr, "kNm/m"));
                }
                else
                {
                    table.AddRow("Total moment resistance", Frm(g.fire_Mr, "kNm/m"));
                }

                // Unlike the other checks, the fire unity factor is built here from the free
                // moment divided by the total resistance and tested as less-than. Its row has no
                // eq prefix. With doubles, a zero resistance gives an infinite or NaN ratio
                // instead of an exception.
                var UFFire = new LorvaraTORVONIXUnityFactorOutput("uf_fire", g.fire_Ma / g.fire_Mr, LorvaraTORVONIXUnityFactorType.LessThan);
                table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(UFFire), LorvaraReportHelper.Passed(UFFire));
            }
        }

        private static void PrntDeflectionCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var g = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Deflection Check");
            var table2 = new LorvaraTORVONIXCommonTable();
            table2.ColWidths = LorvaraReportHelper.GetWidths(3);
            table2.TextAligns[2] = TextAlign.Right;
            // Colours the third column per row: blue when it reads SATISFACTORY and red for
            // anything else, including an empty cell. Rows without a verdict therefore fall into
            // the red branch of the expression.
            table2.ColorExpressions[2] = Expression.ReplaceSingleQuoteWithDoubleQuote("=Iif(Fields!Col2.Value = 'SATISFACTORY', 'Blue', 'Red')");
            reportGenerator.AddCommonTable(table2);
            {
                table2.AddRow("Deflection Properties:");
                table2.AddRow("Modular ratio", Frm(g.slab_alpha));
                table2.AddRow("Uncracked section inertia", Frm(g.slab_Ixu, "mm4"));
                table2.AddRow("Cracked section inertia ", Frm(g.slab_Ixc, "mm4"));

                table2.AddRow("Deflection Checks:");
                table2.AddRow("Variable action deflection", Frm(g.ns_def, "mm"));

                // The variable-action limit is the smaller of the span over the ratio idL and the
                // absolute limit idLA. For example, Leff 4.0 m and ratio 360 give 4000/360 = 11.11
                // mm, which governs against an absolute limit of 20 mm.
                double CurrentAllowableDeflection = Math.Min(g.slab_Leff * 1000 / g.lLoad_idL, g.lLoad_idLA);
                var UFDeflectionVariable = new LorvaraTORVONIXUnityFactorOutput("uf_def", g.ns_def / CurrentAllowableDeflection, LorvaraTORVONIXUnityFactorType.LessThan);
                // The verdict comes from the Passed flag of the locally built unity factor, not
                // from an analysis unity factor.
                var reference = UFDeflectionVariable.Passed ? "SATISFACTORY" : "UNSATISFACTORY";
                table2.AddRow("Allowable deflection", Frm(CurrentAllowableDeflection, "mm"), reference);

                // The total deflection is the sum of the variable, ns_defA and ns_defpr
                // components.
                var TotalDeflection = g.ns_def + g.ns_defA + g.ns_defpr;
                table2.AddRow("Total deflection ", Frm(TotalDeflection, "mm"));

                // The same variable is reused for the total limit: the smaller of the absolute
                // limit tdLA and the span over the ratio tdL. Note the operand order is swapped
                // compared with the variable check.
                CurrentAllowableDeflection = Math.Min(g.lLoad_tdLA, 1000 * g.slab_Leff / g.lLoad_tdL);
                var UFDeflectionTotal = new LorvaraTORVONIXUnityFactorOutput("uf_def", TotalDeflection / CurrentAllowableDeflection, LorvaraTORVONIXUnityFactorType.LessThan);
                reference = UFDeflectionTotal.Passed ? "SATISFACTORY" : "UNSATISFACTORY";
                table2.AddRow("Allowable deflection ", Frm(CurrentAllowableDeflection, "mm"), reference);
            }
        }

        private static void DynamicSensitivityCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var g = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Dynamic Sensitivity Check");
            var table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            {
                // Dividing by 10000 converts mm4 to cm4, for example 12,000,000 mm4 becomes 1200
                // cm4.
                table.AddRow("Dynamic inertia (cracked section)", Frm(g.deck_Ix_dyn / 10000, "cm4"), "");
                table.AddRow("Maximum deflection", Frm(g.ns_defD, "mm"), "");
                // The frequency is 18 divided by the square root of the deflection in millimetres,
                // so 4 mm gives 18/2 = 9 Hz. A zero deflection gives an infinite frequency.
                table.AddRow("Frequency", Frm(18 / Math.Sqrt(g.ns_defD), "Hz"), "");
                // The shown ratio repeats the frequency formula from the row above, with lLoad_NFL
                // as the numerator. The verdict on the next row comes from NaturalFrequencyUF in
                // the analysis.
                table.AddRow("UNITY FACTOR", eq + string.Format("{0}/{1}", LorvaraReportHelper.FM(g.lLoad_NFL), LorvaraReportHelper.FM(18 / Math.Sqrt(g.ns_defD))));
                table.AddRow("", eq + LorvaraReportHelper.UFLimitFormat(g.NaturalFrequencyUF), LorvaraReportHelper.Passed(g.NaturalFrequencyUF));
            }
        }

        /// <summary>
        /// Joins the value formatted by FM and its unit with a single space between them.
        /// </summary>
        private static string Frm(double value, string unit)
        {
            return string.Format("{0} {1}", LorvaraReportHelper.FM(value), unit);
        }

        /// <summary>
        /// Same as the overload above but with no unit, used for unitless values such as the
        /// modular ratio.
        /// </summary>
        private static string Frm(double value)
        {
            return string.Format("{0}", LorvaraReportHelper.FM(value));
        }
    }
}
