/*
 * Builds the text content of a Textbox. TextRun is one piece of text with its font settings,
 * TextRuns groups the pieces, and Paragraph wraps the group with an alignment. Each Element nests
 * the inner Element, so one read of Paragraph.Element gives the whole tree.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// Value is written as given; a leading "=" makes it an expression. An unset FontSize leaves
    /// the RDL default of 10 pt.
    /// </summary>
    public class TextRun : IElement
    {
        public string Value { get; set; }
        public Point FontSize { get; set; }
        public string FontFamily { get; set; }
        public FontWeight FontWeight { get; set; }
        public string Color { get; set; }

        public XElement Element
        {
            get
            {
                // A null Value becomes an empty Value element. Style entries that are null or at
                // Default are dropped by Rdl.Opt, so a run with nothing set gets an empty Style
                // element.
                return Rdl.E("TextRun",
                    Rdl.E("Value", Value ?? ""),
                    Rdl.E("Style",
                        Rdl.Opt("FontFamily", FontFamily),
                        Rdl.Opt("FontSize", FontSize),
                        Rdl.Opt("FontWeight", FontWeight),
                        Rdl.Opt("Color", Color)));
            }
        }
    }

    public class TextRuns : IElement
    {
        private readonly List<TextRun> m_TextRuns;

        public TextRuns(params TextRun[] textRuns)
        {
            // ToList copies the runs into a new list, so later changes to the passed array do not
            // reach the output. With no runs, an empty TextRuns element is written.
            m_TextRuns = textRuns.ToList();
        }

        public XElement Element
        {
            get { return Rdl.E("TextRuns", m_TextRuns.Select(r => r.Element)); }
        }
    }

    public class Paragraph : IElement
    {
        private readonly TextRuns m_TextRuns;

        public Paragraph(TextRuns textRuns)
        {
            m_TextRuns = textRuns;
        }

        public TextAlign TextAlign { get; set; }

        public XElement Element
        {
            get
            {
                return Rdl.E("Paragraph",
                    m_TextRuns.Element,
                    Rdl.E("Style", Rdl.Opt("TextAlign", TextAlign)));
            }
        }
    }
}
