using TORVONIXReportGenerator.Core;

namespace TORVONIXReportGenerator.Tables
{
    /// <summary>
    /// Prints the report title table built from the model name: the TORVONIX logo, the name and
    /// the LORVARA logo. Built in full by the constructor at the current TOP.
    /// </summary>
    public class LorvaraTORVONIXHeaderTable : LorvaraTORVONIXBasicReportTable
    {
        private const double HeaderHeight = 0.6;

        public LorvaraTORVONIXHeaderTable(string modelName)
        {
            AddRow(modelName);
            BuildTablix(new double[] { 1.5, 4.11, 1.5 }, CreateCell, HeaderHeight);
        }

        private static ReportItem CreateCell(int i)
        {
            if (i != 1)
            {
                return new Image(Source.Embedded, i == 0 ? LorvaraReportHelper.TORVONIX_Logo3 : LorvaraReportHelper.LORVARA_ReportLogo)
                {
                    Sizing = "FitProportional"
                };
            }
            TextRun textRun = new TextRun
            {
                Value = "=Fields!Col0.Value",
                FontFamily = LorvaraReportHelper.FONTFAMILY,
                FontSize = new Point(12),
                FontWeight = FontWeight.Bold
            };
            return new Textbox(new Paragraph(new TextRuns(textRun)) { TextAlign = TextAlign.Center })
            {
                TextboxStyle = new TextboxStyle() { VerticalAlign = VerticalAlign.Middle }
            };
        }
    }
}
