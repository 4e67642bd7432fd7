/*
 * Code-behind of the main window: it fills the design code list, creates the view model and
 * forwards each menu or button click to a single view model method. It also hides and restores the
 * output column for the project page, keeping the last open width in m_OutputWidth, and lets the
 * view model cancel closing.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using TORVONIXDataResources;

namespace TalveLio
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Width of the output column before it was hidden for the project page.
        /// </summary>
        private GridLength m_OutputWidth = new GridLength(0);

        public MainWindow()
        {
            InitializeComponent();
            cmbDesignCode.ItemsSource = LorvaraTORVONIXResourceManager.Instance.GetApplicableDesignCodes();
            // The view model is made after InitializeComponent because its constructor already
            // uses the named parts of this window.
            DataContext = new MainWindowViewModel(this);
        }

        private MainWindowViewModel ViewModel
        {
            get { return (MainWindowViewModel)DataContext; }
        }

        /// <summary>
        /// Follows the project page: while it is shown the output column is closed; leaving it shows
        /// the calculation page and reopens the column.
        /// </summary>
        public void HideOutputPanel(bool hide)
        {
            // Only an open column is saved; hiding twice would otherwise store the zero width, and
            // the column could never come back.
            if (hide && OutputAreaCol.Width.Value > 0)
            {
                m_OutputWidth = OutputAreaCol.Width;
                OutputAreaCol.Width = new GridLength(0);
            }
            if (!hide)
            {
                // The calculation tab is selected first; the stored width is applied only while
                // the column is still closed, so a width set in the meantime is kept.
                CalculationTab.IsSelected = true;
                // If the column was never hidden, m_OutputWidth is still zero and the column stays
                // closed.
                if (OutputAreaCol.Width.Value == 0)
                    OutputAreaCol.Width = m_OutputWidth;
            }
        }

        private void MainWindow_OnClosing(object sender, CancelEventArgs e)
        {
            // CloseProject decides: only Cancel keeps the window open, and any other answer lets
            // it close.
            if (ViewModel.CloseProject() == MessageBoxResult.Cancel)
                e.Cancel = true;
        }

        #region Menu and buttons

        private void New_Click(object sender, RoutedEventArgs e)
        {
            // Passes an empty path, where Template_Click passes the path of the chosen template.
            ViewModel.AddNewProject("");
        }

        private void Template_Click(object sender, RoutedEventArgs e)
        {
            // The clicked item's DataContext is its entry in the bound template list; anything
            // that is not a string is ignored.
            var path = ((FrameworkElement)e.OriginalSource).DataContext as string;
            if (path != null)
                ViewModel.AddNewProject(path);
        }

        private void Open_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.OpenProject(false, false);
        }

        private void RecentFile_Click(object sender, RoutedEventArgs e)
        {
            // Same pattern as Template_Click: the clicked recent-file item carries its path as
            // DataContext.
            var path = ((FrameworkElement)e.OriginalSource).DataContext as string;
            if (path != null)
                ViewModel.OpenRecentProject(path);
        }

        private void Save_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.SaveProject();
        }

        private void SaveAs_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.SaveAsProject(true);
        }

        private void SaveAsTemplate_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.SaveAsTemplate();
        }

        private void Exit_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.ShutDown();
        }

        private void AddModel_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.AddNewModel();
        }

        private void CopyModel_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.CopyActiveCalc();
        }

        private void RemoveModel_Click(object sender, RoutedEventArgs e)
        {
            // Passes the list's current selection, which is null when nothing is selected.
            ViewModel.RemoveModel(lstModels.SelectedItem);
        }

        private void AnalyseSelected_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.AnalyseSelectedModel();
        }

        private void AnalyseAll_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.AnalyseAllModels();
        }

        private void Report_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.ShowReport();
        }

        private void Calculator_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.ShowCalculator();
        }

        private void TechHelp_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.ShowTechHelp();
        }

        private void CheckUpdate_Click(object sender, RoutedEventArgs e)
        {
            ViewModel.CheckSoftwareUpdate();
        }

        #endregion
    }
}
