/*
 * Adds a table of bending moment, shear and deflection against distance from the left, starting on
 * a new page, with one row per analysis result after a heading row. It uses the same gating as the
 * graphical results: an analysed model, a deck that is not permanent shuttering, full output, and
 * tabular printing switched on.
 */
using TORVONIXReportGenerator.Core;
using TORVONIXDataModel;
using TORVONIXReportGenerator.Tables;

namespace TORVONIXReportGenerator.Builders
{
    internal class TabularResults
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, TORVONIXDataModel.LorvaraTORVONIXModelData m)
        {
            if (!m.IsAnalysed()) return;
            if (m.ProfileData.PermanentShuttering != TORVONIXShared.DataStructure.LorvaraTORVONIXPermanentShuttering.Yes &&
                LorvaraReportHelper.Options.PrintingFullOutput)
            {
                if (LorvaraReportHelper.Options.PrintingTabular)
                {
                    reportGenerator.AddPageBreak(BreakLocation.Start, false);
                    reportGenerator.AddHeader2("• Tabular Results");

                    LorvaraTORVONIXCommonTable table = new LorvaraTORVONIXCommonTable();
                    table.ColWidths = new double[] { 1.5, 1.5, 1.5, 1.5 };
                    // The table is registered with the generator before its rows are added.
                    reportGenerator.AddCommonTable(table);

                    table.AddRow("Distance from left (m)", "Bending Moment (kNm)", "Shear Force (kN)", "Deflection (mm)");
                    TORVONIXAnalysisOutput.LorvaraCMFGDAOutput analysisOutput = LorvaraReportHelper.GetAnalysisOutput(m);
                    // An empty result array leaves only the heading row. Every value in each row
                    // passes through FM.
                    for (int i = 0; i < analysisOutput.TabularResults.Length; i++)
                    {
                        TORVONIXAnalysisOutput.LorvaraCMFGTabularResult tr = analysisOutput.TabularResults[i];
                        table.AddRow(
                            LorvaraReportHelper.FM(tr.Dis),
                            LorvaraReportHelper.FM(tr.Mom),
                            LorvaraReportHelper.FM(tr.Shear),
                            LorvaraReportHelper.FM(tr.Def)
                            );
                    }
                }
            }
        }
    }
}
