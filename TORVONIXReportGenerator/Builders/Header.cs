/*
 * Starts the report with a header table built from the model's name alone; no other model data or
 * content is added.
 */
using TORVONIXReportGenerator.Tables;

namespace TORVONIXReportGenerator.Builders
{
    internal class Header
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, TORVONIXDataModel.LorvaraTORVONIXModelData model)
        {
            LorvaraTORVONIXHeaderTable table = new LorvaraTORVONIXHeaderTable(model.Name);
            reportGenerator.AddTable(table);
        }
    }
}
