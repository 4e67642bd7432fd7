using TORVONIXReportGenerator.Core;

namespace TORVONIXReportGenerator.Tables
{
    /// <summary>
    /// A plain table: one column per ColWidths entry (inches), each showing the field of the same
    /// index. Unset ColWidths give 4 equal columns across 7.11 in.
    /// </summary>
    public class LorvaraTORVONIXCommonTable : LorvaraTORVONIXBasicReportTable
    {
        public LorvaraTORVONIXCommonTable()
        {
            ColWidths = new double[] { 1.7775, 1.7775, 1.7775, 1.7775 };
            TextAligns = new TextAlign[MaxColumns];
            ColorExpressions = new string[MaxColumns];
        }

        public double[] ColWidths { get; set; }
        public TextAlign[] TextAligns { get; }
        public string[] ColorExpressions { get; }
        public TextboxStyle TextboxStyle { get; set; }

        /// <summary>
        /// Builds the Tablix and the data set from the settings as they are now. Must be called
        /// before the table is added.
        /// </summary>
        public void BuildTableTemplate()
        {
            BuildTablix(ColWidths, CreateCell, RowHeight);
        }

        private ReportItem CreateCell(int i)
        {
            TextRun textRun = new TextRun
            {
                Value = "=Fields!Col" + i + ".Value",
                FontFamily = LorvaraReportHelper.FONTFAMILY,
                FontSize = new Point(LorvaraReportHelper.DEFAULTFONTSIZE),
                Color = ColorExpressions[i]
            };
            return new Textbox(new Paragraph(new TextRuns(textRun)) { TextAlign = TextAligns[i] })
            {
                TextboxStyle = TextboxStyle
            };
        }
    }
}
