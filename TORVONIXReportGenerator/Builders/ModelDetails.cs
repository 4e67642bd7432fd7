/*
 * Writes the first report section: a bordered four-column table titled with the model name,
 * holding design standard, project, client and preparer details. Project-level fields come from
 * projectDetails and the projectName argument. Preparer, company, slab reference, checker and
 * comments come from the model's own Details.
 */
using TORVONIXReportGenerator.Core;
using TORVONIXReportGenerator.Tables;
using System;

namespace TORVONIXReportGenerator.Builders
{
    internal class ModelDetails
    {
        public static void Build(LorvaraTORVONIXReportGenerator reportGenerator, TORVONIXDataModel.LorvaraTORVONIXModelData model,
            TORVONIXDataModel.LorvaraTORVONIXDetails projectDetails, string projectName)
        {
            reportGenerator.AddHeader1($"1.Calculation Details [{model.Name}]");

            LorvaraTORVONIXCommonTable table = new LorvaraTORVONIXCommonTable();
            // Widths alternate a narrow label column with a wide value column.
            table.ColWidths = new double[] { 1.1, 2.05, 1.1, 2.05 };


            table.TextboxStyle = CreateTextboxStyle();

            table.AddRow("Design Standard", model.DesignCode.Label, "Locale", model.Locale.Label);
            table.AddRow(
                "Project Name", projectName, 
                "Prepared By", model.Details.PreparedBy
                );

            table.AddRow("Location", projectDetails.Location, 
                "Company Name", model.Details.CompanyName);

            // The date is the moment the report is generated, written day/month/year; it is not a
            // value stored in the model.
            table.AddRow("Client Name", projectDetails.ClientName, 
                 "Date", DateTime.Now.ToString("dd/MM/yyyy"));


            table.AddRow("Client Company", projectDetails.ClientCompany,
                "Slab Reference", model.Details.SlabReference);

            table.AddRow("Reference", projectDetails.Reference,
              "Checked By", model.Details.CheckedBy
              );

            // Comments take only the left pair, leaving the right pair blank.
            table.AddRow("Comments", model.Details.Comments, "", "");

            reportGenerator.AddCommonTable(table);
        }

        /// <summary>
        /// Builds a solid black border, one point wide, set as the style of this table's textboxes.
        /// </summary>
        private static TextboxStyle CreateTextboxStyle()
        {
            Border border = new Border()
            {
                Color = RdlColor.Black.ToString(),
                Style = BorderStyle.Solid,
                Width = new Point(1)
            };
            return new TextboxStyle() { Border = border };
        }

    }
}
