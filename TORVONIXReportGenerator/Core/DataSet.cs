using System.Linq;
using System.Xml.Linq;

namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// The data set of one table: string fields Col0, Col1, ... read from the local data source
    /// of the same name.
    /// </summary>
    public class DataSet : IElement
    {
        private readonly int m_FieldCount;

        internal DataSet(string name, int fieldCount)
        {
            Name = name;
            m_FieldCount = fieldCount;
        }

        public string Name { get; }

        public XElement Element
        {
            get
            {
                return Rdl.E("DataSet", new XAttribute("Name", Name),
                    Rdl.E("Query",
                        Rdl.E("DataSourceName", Report.DataSourceName),
                        Rdl.E("CommandText", "/* Local Query */")),
                    Rdl.E("Fields", Enumerable.Range(0, m_FieldCount).Select(i =>
                        Rdl.E("Field", new XAttribute("Name", "Col" + i),
                            Rdl.E("DataField", "Col" + i),
                            new XElement(Rdl.Rd + "TypeName", "System.String")))));
            }
        }
    }
}
