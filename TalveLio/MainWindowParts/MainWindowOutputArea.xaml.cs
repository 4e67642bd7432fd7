using System.Linq;
using System.Windows.Controls;
using TORVONIXDataModel;
using TORVONIXReportGenerator;

namespace TalveLio.MainWindowParts
{
    /// <summary>
    ///   Interaction logic for MainWindowOutputArea.xaml: the result summary with the three charts,
    ///   and the full report of the active calculation.
    /// </summary>
    public partial class MainWindowOutputArea : UserControl
    {
        public MainWindowOutputArea()
        {
            InitializeComponent();
            ReportArea = new FullReportArea(this);
        }

        public FullReportArea ReportArea { get; private set; }

        /// <summary>
        /// The full-report tab. The report of the active calculation is built when the tab is shown
        /// and kept until it is cleared.
        /// </summary>
        public class FullReportArea
        {
            private readonly MainWindowOutputArea m_Owner;
            private LorvaraTORVONIXReportGenerator m_Generator;
            private LorvaraTORVONIXModelData m_ReportedModel;

            public FullReportArea(MainWindowOutputArea owner)
            {
                m_Owner = owner;
            }

            public void ClearReport(LorvaraTORVONIXModelData[] models)
            {
                if (models.Contains(m_ReportedModel))
                    m_ReportedModel = null;
            }

            public void Refresh()
            {
                MainWindowViewModel vm = m_Owner.DataContext as MainWindowViewModel;
                if (vm == null)
                    return;
                LorvaraTORVONIXModelData model = vm.ProjectController.ActiveModel;
                m_Owner.Summary.DataContext = model != null && model.IsAnalysed() ? vm.ProjectController.Output : null;
                m_Owner._reportViewer.Visible = model != null && model.IsAnalysed();
                if (!vm.IsFullReportTabSelected || !m_Owner._reportViewer.Visible || m_ReportedModel == model)
                    return;
                if (m_Generator == null)
                    m_Generator = new LorvaraTORVONIXReportGenerator(m_Owner._reportViewer.LocalReport);
                m_Generator.FileName = vm.FileName;
                m_Generator.Project = vm.ProjectController.Project;
                m_Generator.ReportedModels = new[] { model };
                m_Generator.Run();
                m_Owner._reportViewer.RefreshReport();
                m_ReportedModel = model;
            }
        }
    }
}
