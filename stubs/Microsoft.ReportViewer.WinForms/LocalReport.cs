// Stand-in for Microsoft.Reporting.WinForms.LocalReport (Microsoft ReportViewer WinForms).
// The report renderer is not rebuilt: the report keeps the loaded definition and its data sources.
using System.IO;

namespace Microsoft.Reporting.WinForms
{
    public sealed class LocalReport
    {
        private readonly ReportDataSourceCollection m_DataSources = new ReportDataSourceCollection();

        public ReportDataSourceCollection DataSources
        {
            get { return m_DataSources; }
        }

        /// <summary>
        /// Stand-in only, not real ReportViewer API: the report definition last loaded, as text.
        /// </summary>
        public string ReportDefinition { get; private set; }

        public void LoadReportDefinition(Stream report)
        {
            using (StreamReader reader = new StreamReader(report))
            {
                ReportDefinition = reader.ReadToEnd();
            }
        }
    }
}
