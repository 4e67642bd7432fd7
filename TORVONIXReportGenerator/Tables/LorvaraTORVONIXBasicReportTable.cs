using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml.Linq;
using TORVONIXReportGenerator.Core;

namespace TORVONIXReportGenerator.Tables
{
    /// <summary>
    /// A table bound by name to its data: ReportItem is the Tablix, DataSet its data set, and Data
    /// the DataTable handed to the viewer under the data set's name. Data stays live, so rows added
    /// after the table was registered are still shown.
    /// </summary>
    public abstract class LorvaraTORVONIXBasicReportTable
    {
        /// <summary>
        /// The column cap: Data always has string columns Col0 to Col9, so a row may carry more
        /// cells than the table shows.
        /// </summary>
        internal const int MaxColumns = 10;
        internal const double RowHeight = 0.25;

        protected LorvaraTORVONIXBasicReportTable()
        {
            Data = new DataTable();
            for (int i = 0; i < MaxColumns; i++)
            {
                Data.Columns.Add("Col" + i, typeof(string));
            }
        }

        public ReportItem ReportItem { get; private set; }
        public Core.DataSet DataSet { get; private set; }
        public DataTable Data { get; }

        /// <summary>
        /// Missing cells are empty; cells beyond the column cap are ignored.
        /// </summary>
        public void AddRow(params string[] cells)
        {
            DataRow row = Data.NewRow();
            for (int i = 0; i < MaxColumns; i++)
            {
                row[i] = i < cells.Length ? cells[i] : "";
            }
            Data.Rows.Add(row);
        }

        /// <summary>
        /// Builds the Tablix and its data set at the current TOP and moves TOP below its design
        /// row. cell gives the item shown in the column of the given index.
        /// </summary>
        protected void BuildTablix(double[] widths, Func<int, ReportItem> cell, double rowHeight)
        {
            int number = Rdl.NextNumber();
            DataSet = new Core.DataSet("DataSet" + number, MaxColumns);
            Tablix tablix = new Tablix(number, DataSet.Name, rowHeight);
            for (int i = 0; i < widths.Length && i < MaxColumns; i++)
            {
                // A zero-width column is left out of the Tablix.
                if (widths[i] <= 0) continue;
                ReportItem item = cell(i);
                item.InCell = true;
                tablix.AddColumn(widths[i], item);
            }
            tablix.Top = new Inch(LorvaraReportHelper.TOP);
            tablix.Left = new Inch(LorvaraReportHelper.TABLE_LEFT);
            tablix.Height = new Inch(rowHeight);
            tablix.Width = new Inch(tablix.TotalWidth);
            LorvaraReportHelper.TOP += rowHeight;
            ReportItem = tablix;
        }
    }

    /// <summary>
    /// One design row of cells repeated for every row of the data set.
    /// </summary>
    internal class Tablix : ReportItem
    {
        private readonly List<double> m_Widths = new List<double>();
        private readonly List<ReportItem> m_Cells = new List<ReportItem>();
        private readonly string m_GroupName;
        private readonly string m_DataSetName;
        private readonly double m_RowHeight;

        internal Tablix(int number, string dataSetName, double rowHeight)
        {
            m_GroupName = "Details" + number;
            m_DataSetName = dataSetName;
            m_RowHeight = rowHeight;
        }

        internal void AddColumn(double width, ReportItem cell)
        {
            m_Widths.Add(width);
            m_Cells.Add(cell);
        }

        internal double TotalWidth
        {
            get { return m_Widths.Sum(); }
        }

        public override XElement Element
        {
            get
            {
                return ItemElement("Tablix",
                    Rdl.E("TablixBody",
                        Rdl.E("TablixColumns", m_Widths.Select(w => Rdl.E("TablixColumn", Rdl.E("Width", new Inch(w).ToString())))),
                        Rdl.E("TablixRows", Rdl.E("TablixRow",
                            Rdl.E("Height", new Inch(m_RowHeight).ToString()),
                            Rdl.E("TablixCells", m_Cells.Select(c => Rdl.E("TablixCell", Rdl.E("CellContents", c.Element))))))),
                    Rdl.E("TablixColumnHierarchy", Rdl.E("TablixMembers", m_Cells.Select(c => Rdl.E("TablixMember")))),
                    Rdl.E("TablixRowHierarchy", Rdl.E("TablixMembers", Rdl.E("TablixMember", Rdl.E("Group", new XAttribute("Name", m_GroupName))))),
                    Rdl.E("DataSetName", m_DataSetName),
                    PageBreak == null ? null : PageBreak.Element);
            }
        }
    }
}
