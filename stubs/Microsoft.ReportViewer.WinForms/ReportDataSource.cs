// Stand-in for Microsoft.Reporting.WinForms.ReportDataSource and ReportDataSourceCollection
// (Microsoft ReportViewer WinForms): a named data source value bound to a report data set.
using System.Collections.ObjectModel;

namespace Microsoft.Reporting.WinForms
{
    public class ReportDataSource
    {
        public ReportDataSource(string name, object dataSourceValue)
        {
            Name = name;
            Value = dataSourceValue;
        }

        public string Name { get; private set; }

        public object Value { get; private set; }
    }

    public class ReportDataSourceCollection : Collection<ReportDataSource>
    {
    }
}
