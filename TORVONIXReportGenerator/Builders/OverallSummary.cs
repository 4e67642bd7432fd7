/*
 * Writes the overall summary of an analysed model. The heading carries the overall pass state, and
 * the table gives one row per check stage with its status and maximum unity factor. AddRow and
 * Passed turn each unity-factor output into that row. Under Eurocode, a high-concentrated-load
 * warning follows when the analysis reports a transverse reinforcement area.
 */
using TORVONIXAnalysisOutput;
using TORVONIXDataModel;
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;
using TORVONIXShared.DataStructure;
using System.Collections.Generic;

namespace TORVONIXReportGenerator.Builders
{
    internal class OverallSummary
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, TORVONIXDataModel.LorvaraTORVONIXModelData model)
        {
            if (!model.IsAnalysed()) return;
            reportGenerator.AddEmptyLine();

            LorvaraCMFGDAOutput dg = LorvaraReportHelper.GetAnalysisOutput(model);
            // For example, a passed analysis gives "2. Overall Summary [SECTION ADEQUATE]".
            string Str = "2. Overall Summary" +
                $" [{((dg.Passed) ? "SECTION ADEQUATE" : "SECTION INADEQUATE")}]";

            reportGenerator.AddHeader1(Str);

            LorvaraTORVONIXCommonTable tbl = new LorvaraTORVONIXCommonTable();
            tbl.ColWidths = new double[] { 1, 1.5, 1.5, 1.5 };

            // The three ULS rows share one label, left blank after the first row.
            AddRow(tbl, "ULS Checks", "Construction Stage", dg.ConstructionStage.MaxUnityFactor);
            AddRow(tbl, "", "Normal Stage", dg.NormalStage.MaxUnityFactor);
            AddRow(tbl, "", "Fire Limit State", dg.FireStage.MaxUnityFactor);
            AddRow(tbl, "SLS Checks", "", dg.ServiceabilityStage.MaxUnityFactor);

            reportGenerator.AddCommonTable(tbl);

            if (model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
            {
                CheckHighConcentratedLoad(reportGenerator, model);
            }
        }

        private static void CheckHighConcentratedLoad(LorvaraTORVONIXReportGenerator reportGenerator, 
            TORVONIXDataModel.LorvaraTORVONIXModelData model)
        {
            LorvaraCMFGDAOutput dg = LorvaraReportHelper.GetAnalysisOutput(model);
            // Any non-zero area triggers the warning, and that same area is printed as the
            // recommended minimum.
            if (dg.bar_Area_transv_reinf_concentr_load != 0D)
            {
                reportGenerator.AddHeader2("WARNING: High Concentrated Loads");
                reportGenerator.AddText("The requirements of EN1994-1-1 clause 9.4.3 (5) are exceeded.");
                reportGenerator.AddText($"Recommended minimum transverse reinforcement is {LorvaraReportHelper.FM(dg.bar_Area_transv_reinf_concentr_load)} mm².");
            }
        }

        private static List<int> GetLoadIndexesAsOnReport(float[] flags, bool dead)
        {
            List<int> retVal = new List<int>();
            if (flags == null) 
            {
                return retVal;
            }

            int i = 0;
            if (!dead)
            {
                i = 1;
            }

            for (; i <= flags.Length - 1; i += 2)
            {
                if (flags[i] == (-1)) retVal.Add(i + 1);
            }

            return retVal;
        }

        /// <summary>
        /// Serviceability checks use satisfactory-style wording, while all other checks use PASS or
        /// FAIL.
        /// </summary>
        private static string Passed(bool isPassed, bool servStage)
        {
            if (servStage) return (!isPassed) ? ("UNSATISTACTORY") : ("SATISFACTORY");
            else return (!isPassed) ? ("FAIL") : ("PASS");
        }

        /// <summary>
        /// The wording follows UF.IsServCheck from the output, not the row label. A stage that is
        /// not applicable gets "N/A" in place of status and factor.
        /// </summary>
        private static void AddRow(LorvaraTORVONIXCommonTable tbl, string checks, string stage, TORVONIXAnalysisOutput.LorvaraTORVONIXUnityFactorOutput UF)
        {
            if (UF.IsApplicable) tbl.AddRow(checks, stage, Passed(UF.Passed, UF.IsServCheck), "Max Unity Factor = " + TORVONIXShared.LorvaraTORVONIXSharedFun.UFFrmt(UF.Value));
            else tbl.AddRow(checks, stage, "N/A");
        }
    }
}
