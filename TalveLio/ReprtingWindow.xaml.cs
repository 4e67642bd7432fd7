/*
 * Lets the user choose report options and generate a report of the analysed, report-flagged models
 * into an embedded WinForms ReportViewer. The option controls mirror the shared static
 * LorvaraReportHelper.Options. They are filled from it when the window loads, and written back
 * before each run and on closing, so the choices carry over to the next window. The generator is
 * built around the viewer's LocalReport once the viewer raises Load. The generate button is
 * enabled only while at least one model is ticked, a count taken on load and taken again on every
 * check box toggle.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using TORVONIXReportGenerator;
using Microsoft.Reporting.WinForms;
using TORVONIXDataModel;
using ZenleRio;

namespace TalveLio
{
    /// <summary>
    /// Interaction logic for ReprtingWindow.xaml
    /// </summary>
    public partial class ReprtingWindow : Window
    {
        #region Private methods and members
        /// <summary>
        /// Created only in ReportViewer_Load; Button_Click uses it without a null check, so the
        /// viewer must have loaded before the first click.
        /// </summary>
        private LorvaraTORVONIXReportGenerator gen;
        /// <summary>
        /// Number of ticked models; zero disables btnGen.
        /// </summary>
        private int totalNum = 0;
        /// <summary>
        /// Turns true after the first generation, so print layout, full-page zoom and the hidden
        /// document map are applied once and later view changes by the user are kept.
        /// </summary>
        private bool m_SetDisplayMode = false;
        #endregion

        #region Constructors
        public ReprtingWindow(MainWindowViewModel viewModel)
        {
            InitializeComponent();
            this._reportViewer.Load += new System.EventHandler(this.ReportViewer_Load);

            // The same view model serves code-behind access and the XAML bindings.
            ViewModel = viewModel;
            DataContext = viewModel;
        }
        #endregion

        #region Private methods and properties
        public MainWindowViewModel ViewModel { get; set; }

        private void ReportViewer_Load(object sender, System.EventArgs e)
        {
            gen = new LorvaraTORVONIXReportGenerator(this._reportViewer.LocalReport);
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // A model is reported only if its report flag is set and it has been analysed; when
            // none qualify, the generator still runs with an empty array.
            List<LorvaraTORVONIXModelData> analysedModels = ViewModel.ProjectController.Models.Where(m => m.EnvironmentSettings.Report && m.IsAnalysed()).ToList();
            gen.FileName = ViewModel.FileName;
            gen.Project = ViewModel.ProjectController.Project;
            gen.ReportedModels = analysedModels.ToArray();
            // Options are written before Run so the generator sees the choices currently on
            // screen.
            SetReportOptions();
            gen.Run();

            if (m_SetDisplayMode == false)
            {
                this.m_SetDisplayMode = true;
                this._reportViewer.SetDisplayMode(Microsoft.Reporting.WinForms.DisplayMode.PrintLayout);
                this._reportViewer.ZoomMode = Microsoft.Reporting.WinForms.ZoomMode.FullPage;
                this._reportViewer.DocumentMapWidth = 0;
                this._reportViewer.ShowDocumentMapButton = false;
            }
            // Runs on every click so the viewer re-renders with the newly generated data.
            this._reportViewer.RefreshReport();
        }

        private void ReprtingWindow_OnLoaded(object sender, RoutedEventArgs e)
        {
            // Controls are filled from the stored options first, so the closing handler writes
            // back the same values unless the user changes them.
            GetReportOptions();       
            // The button string follows the current width of the options column, the same test the
            // splitter handler uses.
            gs_splitter.CollapseButtonString = OpAreaCol.Width.Value == 0.0 ? "4" : "3";

            // Counts the models already ticked; CheckBox_Checked counts them again on every toggle.
            totalNum = 0;
            foreach (LorvaraTORVONIXModelData item in lstProjectModels.Items)
            {
                totalNum = item.Report == true ? totalNum + 1 : totalNum;
            }

            if (totalNum > 0)
            {
                btnGen.IsEnabled = true;
            }
            else
            {
                btnGen.IsEnabled = false;
            }
        }

        private void ReprtingWindow_OnClosing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            SetReportOptions();
        }

        private void GetReportOptions()
        {
            // The stored precision shows as selected only if it is one of the combo's items.
            txtPrecision.SelectedItem = TORVONIXReportGenerator.LorvaraReportHelper.Options.Precision;

            rdFull.IsChecked = TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingFullOutput;
            // The summary radio is set to the inverse, so exactly one of the pair starts checked;
            // only rdFull is read back.
            rdSummary.IsChecked = !TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingFullOutput;

            chkPrtCon.IsChecked = TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingConsStage;
            chkPrtNor.IsChecked = TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingNormalStage;

            chkPrtGraphs.IsChecked = TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingGraphs;
            chkPrtTabular.IsChecked = TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingTabular;

            chkAddGADrawing.IsChecked = TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingGADrawing;
            chkAddLoadGia.IsChecked = TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingAddLoadDia;
            chkSlabDrawing.IsChecked = TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingSlabDrawing;
            chkProfileDetails.IsChecked = TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingProfileDetails;
        }

        private void SetReportOptions()
        { 
            // Unboxing needs a selected integer item; a null selection throws.
            TORVONIXReportGenerator.LorvaraReportHelper.Options.Precision = (int)txtPrecision.SelectedItem;
            
            // Each bool cast throws if the control's IsChecked is null, so every box must hold
            // true or false.
            TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingFullOutput = (bool)rdFull.IsChecked;

            TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingConsStage = (bool)chkPrtCon.IsChecked;
            TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingNormalStage = (bool)chkPrtNor.IsChecked;

            TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingGADrawing = (bool)chkAddGADrawing.IsChecked;
            TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingAddLoadDia = (bool)chkAddLoadGia.IsChecked;
            TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingSlabDrawing = (bool)chkSlabDrawing.IsChecked;
            TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingProfileDetails = (bool)chkProfileDetails.IsChecked;

            TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingGraphs = (bool)chkPrtGraphs.IsChecked;
            TORVONIXReportGenerator.LorvaraReportHelper.Options.PrintingTabular = (bool)chkPrtTabular.IsChecked;
        }

        /// <summary>
        /// Handles both Checked and Unchecked; the ticked models are counted, and the button stays
        /// enabled while any model is ticked.
        /// </summary>
        private void CheckBox_Checked(object sender, RoutedEventArgs e)
        {
            CheckBox chk = (CheckBox)sender;
            // The binding writes the tick to its model only after this event, so that model's own
            // box is read.
            totalNum = ViewModel.ProjectController.Models.Count(m => m == chk.DataContext ? chk.IsChecked == true : m.Report);

            // Example: with three models, two of them flagged, unticking one gives 1 and the
            // button stays enabled; unticking the other gives 0 and disables it.
            if (totalNum > 0)
            {
                btnGen.IsEnabled = true;
            }
            else
            {
                btnGen.IsEnabled = false;
            }
        }

        private void Close_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        #endregion

        private void gs_splitter_ButtonClick(object sender)
        {
            // Any non-zero width counts as open and collapses to 0; a closed column reopens at a
            // fixed 250 units, not at its former width.
            if (OpAreaCol.Width.Value == 0.0)
            {
                OpAreaCol.Width = new GridLength(250);
            }
            else
            {
                OpAreaCol.Width = new GridLength(0);
            }
            
            // Refreshed after the toggle so the button string matches the new state, as on load.
            gs_splitter.CollapseButtonString = OpAreaCol.Width.Value == 0.0 ? "4" : "3";

        }

    }
}
