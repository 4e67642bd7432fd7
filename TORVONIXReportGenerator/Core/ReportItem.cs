using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// Base of every report item. The name is generated here, unique across the report. An item
    /// with no Width reaches the right edge of the content, 7.21 in.
    /// </summary>
    public abstract class ReportItem : IElement
    {
        protected ReportItem()
        {
            Name = GetType().Name + Rdl.NextNumber();
        }

        internal string Name { get; }

        public Inch Top { get; set; }
        public Inch Left { get; set; }
        public virtual Inch Height { get; set; }
        public virtual Inch Width { get; set; }
        public PageBreak PageBreak { get; set; }

        /// <summary>
        /// Set for an item placed in a table cell, which takes its place and size from the cell.
        /// </summary>
        internal bool InCell { get; set; }

        public abstract XElement Element { get; }

        internal double Bottom
        {
            get { return (Top == null ? 0 : Top.Value) + (Height == null ? 0 : Height.Value); }
        }

        internal double Right
        {
            get { return (Left == null ? 0 : Left.Value) + ActualWidth.Value; }
        }

        internal Inch ActualWidth
        {
            get { return Width ?? new Inch(Rdl.ContentWidth - (Left == null ? 0 : Left.Value)); }
        }

        /// <summary>
        /// The named item element with the given content followed by its place and size.
        /// </summary>
        protected XElement ItemElement(string name, params object[] content)
        {
            XElement element = new XElement(Rdl.Ns + name, new XAttribute("Name", Name), content);
            if (!InCell)
            {
                element.Add(Rdl.Opt("Top", Top), Rdl.Opt("Left", Left), Rdl.Opt("Height", Height), Rdl.E("Width", ActualWidth.ToString()));
            }
            return element;
        }
    }
}
