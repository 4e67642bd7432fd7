using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// IElement interface
    /// </summary>
    public interface IElement
    {
        /// <summary>
        /// The XML element that this report item contributes to the report definition.
        /// </summary>
        XElement Element { get; }
    }
}
