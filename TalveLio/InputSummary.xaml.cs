/*
 * Dialog that reuses the main input area to show all the input of the active calculation
 * read-only; ShowDialog returns true only when Analyse is pressed.
 */
using System.Windows;
using System.Windows.Controls;

namespace TalveLio
{
    /// <summary>
    /// Interaction logic for InputSummary.xaml: shows every input section of the calculation about
    /// to be analysed, read-only; Analyse confirms.
    /// </summary>
    public partial class InputSummary : Window
    {
        public InputSummary()
        {
            InitializeComponent();
        }

        private void InputSummary_OnLoaded(object sender, RoutedEventArgs e)
        {
            // Only each section's content is disabled, not the expander itself, so the sections
            // can still be opened and closed.
            foreach (Expander section in new[] { InputArea.ModelDetails_Expander, InputArea.GA_Expander, InputArea.Loading_Expander, InputArea.Profile_Expander, InputArea.Slab_Expander, InputArea.Analysis_Expander })
            {
                section.Visibility = Visibility.Visible;
                ((UIElement)section.Content).IsEnabled = false;
            }
            // DataContext must be a WindowViewModelBase by the time the window loads, or this cast
            // throws.
            var model = ((WindowViewModelBase)DataContext).ProjectController.ActiveModel;
            InputArea.RefreshGeneralArrangementGraph(model);
            InputArea.RefreshCrossSectionGraph(model);
            InputArea.RefreshGridHeaders();
        }

        private void Analyse_Click(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult closes the window and makes ShowDialog return true.
            DialogResult = true;
        }
    }
}
