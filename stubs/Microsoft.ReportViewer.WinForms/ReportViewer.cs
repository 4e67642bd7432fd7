// Stand-in for Microsoft.Reporting.WinForms.ReportViewer (Microsoft ReportViewer WinForms control).
// The renderer is not rebuilt: RefreshReport shows the loaded report definition as text.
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
        private readonly TextBox m_Text = new TextBox();

        public ReportViewer()
        {
            m_Text.Multiline = true;
            m_Text.ReadOnly = true;
            m_Text.WordWrap = false;
            m_Text.ScrollBars = ScrollBars.Both;
            m_Text.Dock = DockStyle.Fill;
            Controls.Add(m_Text);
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
            // A multiline TextBox breaks lines at "\r\n" only.
            m_Text.Text = (m_LocalReport.ReportDefinition ?? "").Replace("\r\n", "\n").Replace("\n", "\r\n");
        }
    }
}
