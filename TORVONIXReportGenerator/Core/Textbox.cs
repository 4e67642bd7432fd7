/*
 * Defines three report items, a growable Textbox holding one Paragraph, a solid Line and an Image.
 * Each writes its element through ItemElement, which adds place and size unless the item sits in a
 * table cell.
 */
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    public class Textbox : ReportItem
    {
        private readonly Paragraph m_Paragraph;

        public Textbox(Paragraph paragraph)
        {
            m_Paragraph = paragraph;
        }

        public TextboxStyle TextboxStyle { get; set; }

        public override XElement Element
        {
            get
            {
                // CanGrow lets the box grow past its Height to fit its text. The Style element is
                // left out when TextboxStyle is null.
                return ItemElement("Textbox", Rdl.E("CanGrow", "true"), Rdl.E("KeepTogether", "true"),
                    Rdl.E("Paragraphs", m_Paragraph.Element),
                    TextboxStyle == null ? null : TextboxStyle.Element);
            }
        }
    }

    public class Line : ReportItem
    {
        public override XElement Element
        {
            // Only the border style is written, always Solid, with no colour or width.
            get { return ItemElement("Line", Rdl.E("Style", Rdl.E("Border", Rdl.E("Style", BorderStyle.Solid.ToString())))); }
        }
    }

    public class Image : ReportItem
    {
        private readonly Source m_Source;
        private readonly string m_Value;

        public Image(Source source, string value)
        {
            m_Source = source;
            m_Value = value;
            // Every new image starts at AutoSize, and only internal code can change Sizing.
            Sizing = "AutoSize";
        }

        /// <summary>
        /// AutoSize keeps the image's natural size; a table cell fits it instead.
        /// </summary>
        internal string Sizing { get; set; }

        public override XElement Element
        {
            get { return ItemElement("Image", Rdl.E("Source", m_Source.ToString()), Rdl.E("Value", m_Value), Rdl.E("Sizing", Sizing)); }
        }
    }
}
