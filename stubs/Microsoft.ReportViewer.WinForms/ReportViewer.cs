// Stand-in for Microsoft.Reporting.WinForms.ReportViewer (Microsoft ReportViewer WinForms control).
// The renderer is not rebuilt: RefreshReport shows the loaded report definition as text, line by line.
using System.Windows.Forms;

namespace Microsoft.Reporting.WinForms
{
    public enum DisplayMode
    {
        Normal,
        PrintLayout
    }

    public enum ZoomMode
    {
        FullPage,
        PageWidth,
        Percent
    }

    public class ReportViewer : UserControl
    {
        private readonly LocalReport m_LocalReport = new LocalReport();
        /// <summary>
        /// One line of the definition per item: a list draws only the visible lines, where a
        /// multiline TextBox under Mono measures every character of the embedded image data.
        /// </summary>
        private readonly ListBox m_Lines = new ListBox();

        public ReportViewer()
        {
            m_Lines.IntegralHeight = false;
            m_Lines.Dock = DockStyle.Fill;
            Controls.Add(m_Lines);
        }

        public LocalReport LocalReport
        {
            get { return m_LocalReport; }
        }

        public DisplayMode DisplayMode { get; private set; }

        public ZoomMode ZoomMode { get; set; }

        public int DocumentMapWidth { get; set; }

        public bool ShowDocumentMapButton { get; set; }

        public void SetDisplayMode(DisplayMode mode)
        {
            DisplayMode = mode;
        }

        public void RefreshReport()
        {
            m_Lines.BeginUpdate();
            m_Lines.Items.Clear();
            m_Lines.Items.AddRange((m_LocalReport.ReportDefinition ?? "").Replace("\r\n", "\n").Split('\n'));
            m_Lines.EndUpdate();
        }
    }
}
