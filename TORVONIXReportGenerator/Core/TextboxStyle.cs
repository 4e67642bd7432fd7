/*
 * Writes a Textbox's Style element. It holds the Border when one is set, and VerticalAlign unless
 * it is the Default member.
 */
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// The Style element of a Textbox.
    /// </summary>
    public class TextboxStyle : IElement
    {
        public VerticalAlign VerticalAlign { get; set; }
        public Border Border { get; set; }

        public XElement Element
        {
            get
            {
                return Rdl.E("Style",
                    Border == null ? null : Border.Element,
                    Rdl.Opt("VerticalAlign", VerticalAlign));
            }
        }
    }
}
