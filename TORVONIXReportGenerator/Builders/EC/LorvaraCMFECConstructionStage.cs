/*
 * Writes the construction-stage section of a deck design report from analysis results that have
 * already been computed. Build checks the report options, starts a new page and heading, and then
 * calls six printers in a fixed order: effective span, unfactored actions, shear, bending,
 * combined effects and deflection. Each printer fetches the analysis output itself and appends
 * headers, notes and tables to the generator in reading order. The value d = (deck_Prop + 1) *
 * spanType, worked out separately in three printers, decides which checks appear. Most tables show
 * a formula string beside a unity factor that is already held in the output; only the two
 * deflection unity factors are built here.
 */
using System;
using System.Linq;
using TORVONIXAnalysisOutput;
using TORVONIXDataModel;
using TORVONIXDataResources;
using TORVONIXReportGenerator;
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;
using TORVONIXShared;
using TORVONIXShared.DataStructure;

namespace TORVONIXReportGenerator.Builders.EC
{
    /// <summary>
    /// To generate Construction stage.
    /// </summary>
    internal class LorvaraCMFECConstructionStage
    {
        /// <summary>
        /// Prefix for the right-hand cells of the combined-effects rows, so that a formula row and
        /// its result row both read as "= ...".
        /// </summary>
        private static string eq = "= ";

        /// <summary>
        /// Nothing is written unless the model is analysed and both full output and
        /// construction-stage printing are enabled. Both checks come before the page break, so a
        /// skipped section leaves no empty page. The order of the calls below sets the order of the
        /// subsections in the report.
        /// </summary>
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            if (!(model.IsAnalysed() && LorvaraReportHelper.Options.PrintingFullOutput)) return;
            if (!LorvaraReportHelper.Options.PrintingConsStage) return;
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
        /// Lists both candidates for the effective span but does not take the minimum itself. The
        /// "Therefore Le" row prints op.deck_leff as the analysis gives it.
        /// </summary>
        private static void PrntEffectiveSpanData(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var op = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Effective Span of Deck");
            // With spanType 2, the note appears only when the two spans differ by at least 0.01.
            // For example, spans of 3.00 and 3.005 print no note.
            if (op.spanType == 2 && Math.Abs(op.span1 - op.span2) >= 0.01)
            {
                reportGenerator.AddText("Note: Critical span is longer span");
            }
            var table = new LorvaraTORVONIXCommonTable();
            table.ColWidths = new double[] { 2, 1.5 };
            reportGenerator.AddCommonTable(table);
            table.AddRow("Effective span Le, is the smaller of", "");
            table.AddRow("1) c/c of supports", Frm(op.span, "m"));
            // deck_h is divided by 1000 before it is added to the clear span. For example, a clear
            // span of 2.9 and deck_h of 100 give 2.9 + 0.1 = 3.0 m on the next row.
            table.AddRow("2) clear span + deck depth", Frm(op.deck_clearSpan) + "  +  " + Frm(op.deck_h) + "/ 1000 ");
            table.AddRow("", Frm(op.deck_clearSpan + op.deck_h/1000, "m"));
            table.AddRow("Therefore Le", "= " + Frm(op.deck_leff, "m"));
            
        }

    




        /// <summary>
        /// Prints the unfactored permanent and variable actions per square metre, followed by notes
        /// naming the ULS and SLS combinations. No combination is computed here.
        /// </summary>
        private static void PrntLoadingsData(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var op = LorvaraReportHelper.GetAnalysisOutput(model);

            reportGenerator.AddHeader2("• Actions (Unfactored)");


            var table = new LorvaraTORVONIXCommonTable();
            table.ColWidths = new double[] { 2, 1.5, 1.5 };
            reportGenerator.AddCommonTable(table);
            table.AddRow("Permanent:");
            table.AddRow("Self weight of decking", Frm(op.lLoad_dld, "kN/m²"), "");
            table.AddRow("Reinforcement", Frm(op.lLoad_reinft, "kN/m²"), "");

            table.AddRow("Variable:");
            // lLoad_dlcW includes the ponding allowance, so the ponding part is taken out here and
            // shown on its own row. For example, 2.6 and 0.2 print as 2.4 and 0.2, which sum back
            // to the wet total.
            table.AddRow("Self weight of concrete slab (wet)", Frm(op.lLoad_dlcW - op.lLoad_dlcp, "kN/m²"), "");
            table.AddRow("Additional slab weight due to ponding", Frm(op.lLoad_dlcp, "kN/m²"), "");
            table.AddRow("Construction load", Frm(op.lLoad_ilc, "kN/m²"), "");
            table.AddRow("Construction load patch", Frm(op.lLoad_ilc, "kN/m²"), "");



            reportGenerator.AddHeader2("• Combination of Actions");
            reportGenerator.AddText("Note: The load combination for the ULS verification is as defined in EN 1990 § 6.4.3.2 (6.10).");
            reportGenerator.AddText("Note: The load combination for the SLS verification is the characteristic load combination as defined in EN 1990 § 6.5.3.");
        }

        /// <summary>
        /// Prints two checks, each with its unity factor and pass status taken from the output:
        /// applied shear against web shear resistance, and applied reaction against web crushing
        /// resistance.
        /// </summary>
        private static void PrntShearResistanceCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var op = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Shear Resistance Check (BS EN 1993-1-3 Clause 6.1.5 and 6.1.7.3)");
            var table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            // For example, deck_Prop 0 with spanType 1 gives d = 1, so both applied rows show
            // cs_Va. spanType 2 gives d = 2, so the maximum overall shear and maximum reaction
            // fields are used instead.
            var d = (op.deck_Prop + 1) * op.spanType;
            if (d > 1)
            {
                table.AddRow("Applied shear", Frm(op.cs_VaMMaxOverallShear, "kN/m"));
            }
            else
            {
                table.AddRow("Applied shear", Frm(op.cs_Va, "kN/m"));
            }
            table.AddRow("Web shear resistance, Pv ", Frm(op.cs_Vr, "kN/m"));
            table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(op.DeckVerticalShearUF), LorvaraReportHelper.Passed(op.DeckVerticalShearUF));

            if (d > 1)
            {
                table.AddRow("Applied reaction", Frm(op.cs_VaWMaxReac, "kN/m"));
            }
            else
            {
                table.AddRow("Applied reaction", Frm(op.cs_Va, "kN/m"));
            }
            table.AddRow("Web crushing resistance, Pw ", Frm(op.cs_Pw, "kN/m"));
            table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(op.DeckWebCrushingUF), LorvaraReportHelper.Passed(op.DeckWebCrushingUF));

        }

        /// <summary>
        /// Prints the sagging check for every case and adds the hogging check for the larger values
        /// of d. An optional note first states the percentage of hogging moment redistributed.
        /// </summary>
        private static void PrntBendingCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var op = LorvaraReportHelper.GetAnalysisOutput(model);
            reportGenerator.AddHeader2("• Bending Resistance Check");
            var d = (op.deck_Prop + 1) * op.spanType;
            if (d != 1 && op.cs_pdist != 0)//if a redistribution of moment is done
            {
                reportGenerator.AddText(
                    "*** Note: A " + op.cs_pdist + "% redistribution of hogging moment is taken based on equilibrium of the continuous decking as the sagging moment does not exceed the design resistance"
                    );
            }

            var table = LorvaraReportHelper.AddThreeColTable(reportGenerator);

            table.AddRow("Sagging:");
            // The position of the maximum sagging moment is only meaningful when the two spans
            // differ by more than 0.01, so it is printed only in that case.
            if (op.spanType == op.stDOUBLEorCONTINUOUS && Math.Abs(op.span1 - op.span2) > 0.01)
            {
                table.AddRow("Max applied moment is at ", Frm(op.cs_xmP) + " m from support in longer span", "");
            }
            table.AddRow("Max applied moment", Frm(op.cs_Map, "kNm/m"));

            table.AddRow("Moment resistance", Frm(op.cs_MrP, "kNm/m"));
            table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(op.ufs_aaP), LorvaraReportHelper.Passed(op.ufs_aaP));

            // For example, deck_Prop 0 with spanType 1 gives d = 1, so no hogging rows appear. Any
            // d of 2 or more adds the hogging moment, its resistance and its unity factor.
            if (d >= 2)//for Double2 and Continuous modes
            {
                table.AddRow("Hogging:");
                table.AddRow("Applied moment", Frm(op.cs_ManW, "kNm/m"));
                table.AddRow("Moment resistance", Frm(op.cs_MrN, "kNm/m"));
                table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(op.ufs_aaN), LorvaraReportHelper.Passed(op.ufs_aaN));
            }
        }

        /// <summary>
        /// Writes nothing, not even its heading, when d is below 2. Otherwise it prints, in order,
        /// bending with web crushing, bending with shear, uplift for unequal double spans, and the
        /// SLS support interaction check.
        /// </summary>
        private static void PrntCombinedEffectsCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var op = LorvaraReportHelper.GetAnalysisOutput(model);

            var d = (op.deck_Prop + 1) * op.spanType;
            if (d < 2) return;

            reportGenerator.AddHeader2("• Combined Effects");

            //bending and Web crushing
            reportGenerator.AddHeader2("Bending and Web Crushing (BS EN 1993-1-3 Clause 6.1.11)");

            string note = "";
            // The note is kept in a variable so that the bending and shear block below can
            // repeat it. An empty string means no note was written.
            if (d != 1 && op.cs_pdist != 0)//if a redistribution of moment is done
            {
                note = "*** Note: A " + LorvaraReportHelper.FM(op.cs_pdist) + "% redistribution of hogging moment is taken based on equilibrium of the continuous decking as the sagging moment does not exceed the design resistance";
                reportGenerator.AddText(note);
            }
            var table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
            table.AddRow("Unity Factor is the worst case of");


            var res = TORVONIXDataResources.LorvaraTORVONIXResourceManager.Instance;
            // The profile is looked up by name, grade, thickness and design code. Its webcrushUF
            // is the divisor printed in both the ULS web-crushing formulas and the SLS formulas
            // below.
            var prof = res.FindProfile(model.ProfileData.Name, model.ProfileData.Grade, model.ProfileData.Thk, model.DesignCode);
            var webcrushUF = prof.webcrushUF;
            // This string only displays the inputs; the value on the next row comes from
            // op.ufs_ee1. For example, (5 / 10 + 4 / 8) / 1.25 reads as 0.8.
            string line = string.Format("({0} / {1} + {2} / {3}) / {4}", 
                LorvaraReportHelper.FM(op.cs_VaW),
                LorvaraReportHelper.FM(op.cs_Pw),
                LorvaraReportHelper.FM(op.cs_ManW),
                LorvaraReportHelper.FM(op.cs_MrN),
                webcrushUF);

            table.AddRow("1. Maximum hogging", eq + line);
            table.AddRow("", eq + LorvaraReportHelper.FM(op.ufs_ee1.Value));

            string line2 = string.Format("({0} / {1} + {2} / {3}) / {4}",
                LorvaraReportHelper.FM(op.cs_VaWMaxReac),
                LorvaraReportHelper.FM(op.cs_Pw),
                LorvaraReportHelper.FM(op.cs_ManWMaxReac),
                LorvaraReportHelper.FM(op.cs_MrN),
                webcrushUF);
            table.AddRow("2. Maximum reaction", eq + line2);
            table.AddRow("", eq + LorvaraReportHelper.FM(op.ufs_ee2.Value));

            // The larger of the two unity factors governs, and a tie selects ufs_ee2. The variable
            // is reused for the later checks.
            LorvaraTORVONIXUnityFactorOutput uf1 = op.ufs_ee1.Value > op.ufs_ee2.Value ? op.ufs_ee1 : op.ufs_ee2;
            table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(uf1), LorvaraReportHelper.Passed(uf1));

            //bending and shear
            reportGenerator.AddHeader2("Bending and Shear (BS EN 1993-1-3 Clause 6.1.10)");

            // A zero interaction value replaces the whole bending-and-shear block with the
            // low-shear note. Otherwise the redistribution note, if one was made, is repeated
            // before the new table.
            if (op.MomentShearInteractionUF.Value == 0)
            {
                reportGenerator.AddText("*** Note: Low shear - This check is not required");
            }
            else
            {
                if (!string.IsNullOrEmpty(note))
                {
                    reportGenerator.AddText(note);
                }
                table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
                table.AddRow("Unity Factor is the worst case of");

                // Displays M/Mr + (1 - MfRd/MplRd)(2V/Vr - 1). For example, 4/8 + (1 - 0.6)(2*6/10
                // - 1) = 0.5 + 0.4*0.2 = 0.58.
                line = string.Format("{0} / {1} + (1-{2} / {3})*((2*{4}/{5})-1)",
                    LorvaraReportHelper.FM(op.cs_ManW), LorvaraReportHelper.FM(op.cs_MrN), LorvaraReportHelper.FM(op.deck_MfRd), LorvaraReportHelper.FM(op.deck_MplRd), LorvaraReportHelper.FM(op.CS_VaMW), LorvaraReportHelper.FM(op.cs_Vr));

                table.AddRow("1. Maximum hogging", eq + line);
                table.AddRow("", eq + LorvaraReportHelper.FM(op.ufs_dd1.Value));

                line2 = string.Format("{0} / {1} + (1-{2} / {3})*((2*{4}/{5})-1)",
                    LorvaraReportHelper.FM(op.cs_ManWMaxIntermShear), LorvaraReportHelper.FM(op.cs_MrN), LorvaraReportHelper.FM(op.deck_MfRd), LorvaraReportHelper.FM(op.deck_MplRd), LorvaraReportHelper.FM(op.cs_VAMWMaxIntermShear), LorvaraReportHelper.FM(op.cs_Vr));
                table.AddRow("2. Maximum shear", eq + line2);
                table.AddRow("", eq + LorvaraReportHelper.FM(op.ufs_dd2.Value));

                uf1 = op.ufs_dd1.Value > op.ufs_dd2.Value ? op.ufs_dd1 : op.ufs_dd2;
                table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(uf1), LorvaraReportHelper.Passed(uf1));
            }

            // Unlike the span tests elsewhere, this one uses exact inequality of span1 and span2,
            // with no tolerance.
            if (op.spanType == 2 && op.span1 != op.span2)
            {
                reportGenerator.AddHeader2("Uplift");
                table = LorvaraReportHelper.AddThreeColTable(reportGenerator);

                // A negative cs_RcUP is reported as the uplift force. Zero or a positive value
                // prints "None".
                if (op.cs_RcUP < 0)
                {
                    table.AddRow("Uplift force = ", Frm(op.cs_RcUP, "kN/m"));
                }
                else
                {
                    table.AddRow("Uplift force", "None");
                }
            }

            reportGenerator.AddHeader2("Support Interaction Check at Serviceability Limit State (BS EN 1993-1-3 Clause 7.2)");

            // After the early return d is at least 2, so this table is written whenever the
            // section is.
            if (d != 1)
            {
                table = LorvaraReportHelper.AddThreeColTable(reportGenerator);
                table.AddRow("Unity Factor is the worst case of");

                // The SLS form divides the summed ratios by 0.9 times webcrushUF instead of by
                // webcrushUF alone.
                line = string.Format("({0} / {1} + {2} / {3}) / (0.9 * {4})", LorvaraReportHelper.FM(op.cs_VaSLSMaxHog), LorvaraReportHelper.FM(op.cs_Pw), LorvaraReportHelper.FM(op.cs_ManSLS), LorvaraReportHelper.FM(op.cs_MrN), webcrushUF);

                table.AddRow("1. Maximum hogging", eq + line);
                table.AddRow("", eq + LorvaraReportHelper.FM(op.ufs_i21.Value));

                line2 = string.Format("({0} / {1} + {2} / {3}) / (0.9 * {4})", LorvaraReportHelper.FM(op.cs_VaSLS), LorvaraReportHelper.FM(op.cs_Pw), LorvaraReportHelper.FM(op.cs_ManSLSMaxReact), LorvaraReportHelper.FM(op.cs_MrN), webcrushUF);
                table.AddRow("2. Maximum reaction", eq + line2);
                table.AddRow("", eq + LorvaraReportHelper.FM(op.ufs_i2.Value));

                uf1 = op.ufs_i21.Value > op.ufs_i2.Value ? op.ufs_i21 : op.ufs_i2;
                table.AddRow("UNITY FACTOR", LorvaraReportHelper.UFLimitFormat(uf1), LorvaraReportHelper.Passed(uf1));
            }
        }

        /// <summary>
        /// Lists the allowable limits without ponding and then checks cs_def1 against
        /// lLoad_cdLnPcrit. When that deflection exceeds the limit, a second set of limits that
        /// include ponding is printed, and cs_def is checked against lLoad_cdLPcrit.
        /// </summary>
        private static void PrntDeflectionCheck(LorvaraTORVONIXReportGenerator reportGenerator, LorvaraTORVONIXModelData model)
        {
            var op = LorvaraReportHelper.GetAnalysisOutput(model);


            reportGenerator.AddHeader2("• Deflection Check");

            reportGenerator.AddText("Allowable deflection is the lesser of ");
            var table = new LorvaraTORVONIXCommonTable();
            table.ColWidths = new double[] { 4, 2 };
            reportGenerator.AddCommonTable(table);


            // The span is multiplied by 1000 before it is divided by the ratio. For example, Le =
            // 3.0 with lLoad_cdLnP = 180 gives 16.67 mm.
            table.AddRow("1) Effective span / deflection limit without ponding", Frm(op.deck_leff * 1000 / op.lLoad_cdLnP, "mm"));
            table.AddRow("2) Deflection limit without ponding, absolute maximum value ", Frm(op.lLoad_cdLAnP, "mm"));
            table.AddRow("3) Slab depth / 10 ", Frm(op.slab_h / 10, "mm"));

            if (op.spanType == 2 && op.span1 != op.span2)
            {
                reportGenerator.AddText("Max deflection is at " + Frm(op.cs_xmP, "m") + " from support in longer span.");
            }

            table = new LorvaraTORVONIXCommonTable();
            table.ColWidths = LorvaraReportHelper.GetWidths(2);
            // The report expression colours the status column blue for "SATISFACTORY" and red for
            // anything else. The single quotes are swapped for double quotes so the expression can
            // be written inside a C# string.
            table.ColorExpressions[1] = Expression.ReplaceSingleQuoteWithDoubleQuote("=Iif(Fields!Col1.Value = 'SATISFACTORY', 'Blue', 'Red')");
            table.TextAligns[1] = TextAlign.Right;
            reportGenerator.AddCommonTable(table);

            // The unity factor is the deflection divided by the governing limit taken from the
            // output. For example, 12 / 16 = 0.75, and Passed then picks both the comparison sign
            // and the status text.
            var uf1 = new LorvaraTORVONIXUnityFactorOutput("uf_cs_def1", op.cs_def1 / op.lLoad_cdLnPcrit, LorvaraTORVONIXUnityFactorType.Normal);
            var pass = uf1.Passed;
            string sL = pass ? " ≤ " : " > ";
            table.AddRow(string.Format("Max self weight deflection = {0} mm {1} {2} mm (UF={3})",
                LorvaraReportHelper.FM(op.cs_def1),
                sL,
                LorvaraReportHelper.FM(op.lLoad_cdLnPcrit),
                LorvaraTORVONIXSharedFun.UFFrmt(uf1.Value)
                ), pass ? "SATISFACTORY" : "CONSIDER PONDING");




            // This test compares the raw values rather than the unity factor's Passed flag; when
            // it holds, the limits and check that include ponding follow.
            if (op.cs_def1 > op.lLoad_cdLnPcrit)
            {
                reportGenerator.AddText("Allowable deflection including ponding is the lesser of");
                table = new LorvaraTORVONIXCommonTable();
                table.ColWidths = new double[] { 4, 2 };
                reportGenerator.AddCommonTable(table);

                table.AddRow("1) Effective span / construction stage deflection limit", Frm(op.deck_leff * 1000 / op.lLoad_cdL, "mm"));
                table.AddRow("2) Construction stage deflection limit, absolute maximum value", Frm(op.lLoad_cdLA, "mm"));
                table = new LorvaraTORVONIXCommonTable();
                table.ColWidths = LorvaraReportHelper.GetWidths(2);
                table.ColorExpressions[1] = Expression.ReplaceSingleQuoteWithDoubleQuote("=Iif(Fields!Col1.Value = 'SATISFACTORY', 'Blue', 'Red')");
                table.TextAligns[1] = TextAlign.Right;
                reportGenerator.AddCommonTable(table);

                // This is the second check, against the limit that includes ponding; a failure
                // here prints "UNSATISFACTORY" rather than "CONSIDER PONDING".
                var uf = new LorvaraTORVONIXUnityFactorOutput("uf_cs_def", op.cs_def / op.lLoad_cdLPcrit, LorvaraTORVONIXUnityFactorType.Normal);
                pass = uf.Passed;
                string sL2 = pass ? " ≤ " : ">";

                table.AddRow(string.Format("Max self weight deflection = {0} mm {1} {2} mm (UF={3})",
                    LorvaraReportHelper.FM(op.cs_def),
                    sL2,
                    LorvaraReportHelper.FM(op.lLoad_cdLPcrit),
                    LorvaraTORVONIXSharedFun.UFFrmt(uf.Value)
                    ), pass ? "SATISFACTORY" : "UNSATISFACTORY");


            }



        }

        /// <summary>
        /// Formats a value with LorvaraReportHelper.FM and appends the unit after a space.
        /// </summary>
        private static string Frm(double value, string unit)
        {
            return string.Format("{0} {1}", LorvaraReportHelper.FM(value), unit);
        }
        /// <summary>
        /// Unitless overload, used where the unit is written by the caller or is not needed. The
        /// result is the FM text unchanged.
        /// </summary>
        private static string Frm(double value)
        {
            return string.Format("{0}", LorvaraReportHelper.FM(value));
        }
    }
}
