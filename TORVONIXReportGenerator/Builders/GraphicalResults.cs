/*
 * Adds the bending moment, shear force and deflection diagrams of an analysed model, starting on a
 * new page. Nothing is written unless the model is analysed, the deck is not permanent shuttering,
 * and both full output and graph printing are enabled.
 */
using TORVONIXReportGenerator.Core;
using TORVONIXDataModel;

namespace TORVONIXReportGenerator.Builders
{
    internal class GraphicalResults
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, TORVONIXDataModel.LorvaraTORVONIXModelData m)
        {
            if (!m.IsAnalysed()) return;
            // Any PermanentShuttering value other than Yes passes this test.
            if (m.ProfileData.PermanentShuttering != TORVONIXShared.DataStructure.LorvaraTORVONIXPermanentShuttering.Yes &&
                LorvaraReportHelper.Options.PrintingFullOutput)
            {
                if (LorvaraReportHelper.Options.PrintingGraphs)
                {
                    reportGenerator.AddPageBreak(BreakLocation.Start, false);
                    reportGenerator.AddHeader1("10.Graphical Results");

                    reportGenerator.AddHeader2("• Bending Moment");
                    // Each diagram is looked up by its own prefix joined with the model GUID.
                    reportGenerator.AddImage(LorvaraReportHelper.CLSCompliant("MomentDiaImg" + m.GUID));

                    reportGenerator.AddHeader2("• Shear Force");
                    reportGenerator.AddImage(LorvaraReportHelper.CLSCompliant("ShearDiaImg" + m.GUID));

                    reportGenerator.AddHeader2("• Deflection");
                    reportGenerator.AddImage(LorvaraReportHelper.CLSCompliant("DefDiaImg" + m.GUID));
                }
            }
        }
    }
}
