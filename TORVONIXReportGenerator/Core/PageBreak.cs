/*
 * Writes a PageBreak element from a location and a flag that are both fixed at construction.
 * Rectangle adds it when its PageBreak is set.
 */
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// Valid only on a Tablix or a Rectangle.
    /// </summary>
    public class PageBreak : IElement
    {
        private readonly BreakLocation m_Location;
        private readonly bool m_ResetPageNumber;

        public PageBreak(BreakLocation location, bool resetPageNumber)
        {
            m_Location = location;
            m_ResetPageNumber = resetPageNumber;
        }

        public XElement Element
        {
            get
            {
                // The flag is written as lowercase "true" or "false", whereas bool.ToString()
                // would give "True" or "False".
                return Rdl.E("PageBreak",
                    Rdl.E("BreakLocation", m_Location.ToString()),
                    Rdl.E("ResetPageNumber", m_ResetPageNumber ? "true" : "false"));
            }
        }
    }
}
