using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// Items may be added after the container was placed; an unset Height or Width is computed
    /// from the items each time it is read.
    /// </summary>
    public abstract class ReportItemsContainer : ReportItem
    {
        private readonly List<ReportItem> m_ReportItems = new List<ReportItem>();
        private Inch m_Height;
        private Inch m_Width;

        public void AddReportItem(ReportItem item)
        {
            m_ReportItems.Add(item);
        }

        public override Inch Height
        {
            get { return m_Height ?? new Inch(m_ReportItems.Count == 0 ? 0 : m_ReportItems.Max(i => i.Bottom)); }
            set { m_Height = value; }
        }

        public override Inch Width
        {
            get { return m_Width ?? new Inch(m_ReportItems.Count == 0 ? 0 : m_ReportItems.Max(i => i.Right)); }
            set { m_Width = value; }
        }

        /// <summary>
        /// Null when empty: RDL wants at least one item in ReportItems.
        /// </summary>
        internal XElement ReportItemsElement
        {
            get { return m_ReportItems.Count == 0 ? null : Rdl.E("ReportItems", m_ReportItems.Select(i => i.Element)); }
        }

        /// <summary>
        /// A page header or footer, shown on every page of its section.
        /// </summary>
        internal XElement PageSectionElement(string name)
        {
            return Rdl.E(name, Rdl.E("Height", Height.ToString()), Rdl.E("PrintOnFirstPage", "true"),
                Rdl.E("PrintOnLastPage", "true"), ReportItemsElement);
        }
    }

    public class Body : ReportItemsContainer
    {
        public override XElement Element
        {
            get { return Rdl.E("Body", ReportItemsElement, Rdl.E("Height", Height.ToString()), Rdl.E("Style")); }
        }
    }

    /// <summary>
    /// Keeps its items on one page; their positions are relative to the rectangle.
    /// </summary>
    public class Rectangle : ReportItemsContainer
    {
        public override XElement Element
        {
            get
            {
                return ItemElement("Rectangle", ReportItemsElement, Rdl.E("KeepTogether", "true"),
                    PageBreak == null ? null : PageBreak.Element);
            }
        }
    }

    public class PageHeader : ReportItemsContainer
    {
        public override XElement Element
        {
            get { return PageSectionElement("PageHeader"); }
        }
    }

    public class PageFooter : ReportItemsContainer
    {
        public override XElement Element
        {
            get { return PageSectionElement("PageFooter"); }
        }
    }
}
