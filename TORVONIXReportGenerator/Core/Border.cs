/*
 * Writes a Border style element. Color, Style and Width are each left out when null, and Style is
 * also left out when it is the Default member.
 */
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    public class Border : IElement
    {
        public string Color { get; set; }
        public BorderStyle Style { get; set; }
        public Point Width { get; set; }

        public XElement Element
        {
            get
            {
                return Rdl.E("Border",
                    Rdl.Opt("Color", Color),
                    Rdl.Opt("Style", Style),
                    Rdl.Opt("Width", Width));
            }
        }
    }
}
