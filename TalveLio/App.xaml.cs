using System.Windows;

namespace TalveLio
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// Runs before the StartupUri window is created, so the view model finds the file named on
        /// the command line.
        /// </summary>
        private void App_OnStartup(object sender, StartupEventArgs e)
        {
            if (e.Args.Length > 0)
                MainWindowViewModel.FileNameArg = e.Args[0];
        }
    }
}
