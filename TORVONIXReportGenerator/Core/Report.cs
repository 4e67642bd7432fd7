using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// One section per model, with its own page header and footer, on an 8.5 x 11 in page.
    /// </summary>
    public class ReportSection : IElement
    {
        private readonly Body m_Body;
        private readonly PageHeader m_Header;
        private readonly PageFooter m_Footer;
        private readonly double m_LeftRightMargin;
        private readonly double m_TopBottomMargin;

        /// <summary>
        /// The margins are in inches: the first for left and right, the second for top and bottom.
        /// </summary>
        public ReportSection(Body body, PageHeader header, PageFooter footer, double leftRightMargin, double topBottomMargin)
        {
            m_Body = body;
            m_Header = header;
            m_Footer = footer;
            m_LeftRightMargin = leftRightMargin;
            m_TopBottomMargin = topBottomMargin;
        }

        public XElement Element
        {
            get
            {
                return Rdl.E("ReportSection",
                    m_Body.Element,
                    Rdl.E("Width", m_Body.Width.ToString()),
                    Rdl.E("Page",
                        m_Header == null ? null : m_Header.Element,
                        m_Footer == null ? null : m_Footer.Element,
                        Rdl.E("PageHeight", "11in"),
                        Rdl.E("PageWidth", "8.5in"),
                        Rdl.E("LeftMargin", new Inch(m_LeftRightMargin).ToString()),
                        Rdl.E("RightMargin", new Inch(m_LeftRightMargin).ToString()),
                        Rdl.E("TopMargin", new Inch(m_TopBottomMargin).ToString()),
                        Rdl.E("BottomMargin", new Inch(m_TopBottomMargin).ToString())));
            }
        }
    }

    /// <summary>
    /// The RDL 2010/01 report definition. Element is built from the current state on every read.
    /// </summary>
    public class Report : IElement
    {
        internal const string DataSourceName = "DummyDataSource";

        private readonly List<ReportSection> m_ReportSections = new List<ReportSection>();
        private readonly List<DataSet> m_DataSets = new List<DataSet>();

        private readonly EmbeddedImages m_EmbeddedImages = new EmbeddedImages();

        public EmbeddedImages EmbeddedImages
        {
            get { return m_EmbeddedImages; }
        }

        public void AddReportSection(ReportSection section)
        {
            m_ReportSections.Add(section);
        }

        public void AddDataSet(DataSet dataSet)
        {
            m_DataSets.Add(dataSet);
        }

        /// <summary>
        /// Replaces an image of the same name, so names stay unique.
        /// </summary>
        public void AddEmbeddedImage(EmbeddedImage image)
        {
            EmbeddedImages.Remove(image.Name);
            EmbeddedImages.Collection.Add(image);
        }

        public XElement Element
        {
            get
            {
                // RDL wants at least one section, so a report with none gets one empty section.
                IEnumerable<ReportSection> sections = m_ReportSections.Count > 0 ? m_ReportSections
                    : new List<ReportSection> { new ReportSection(new Body(), null, null, 0.5, 0.5) };
                return Rdl.E("Report",
                    new XAttribute(XNamespace.Xmlns + "rd", Rdl.Rd),
                    Rdl.E("AutoRefresh", "0"),
                    Rdl.E("DataSources",
                        Rdl.E("DataSource", new XAttribute("Name", DataSourceName),
                            Rdl.E("ConnectionProperties",
                                Rdl.E("DataProvider", "System.Data.DataSet"),
                                Rdl.E("ConnectString", "/* Local Connection */")))),
                    m_DataSets.Count == 0 ? null : Rdl.E("DataSets", m_DataSets.Select(d => d.Element)),
                    Rdl.E("ReportSections", sections.Select(s => s.Element)),
                    EmbeddedImages.Element,
                    new XElement(Rdl.Rd + "ReportUnitType", "Inch"));
            }
        }
    }
}
