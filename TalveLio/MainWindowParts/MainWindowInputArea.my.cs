/*
 * Handles focus, tooltip and loading-graph behaviour for the input area. EnumVisual walks the
 * logical tree below a root and gives each control a tooltip set-up whose opening is redirected
 * into the context-help pane. It also hooks GotFocus on ordinary controls outside the three
 * loading grids to AddLoading_LostFocus, so that moving focus away from the grids hides the
 * add-loading graph. Focusing one of the grids shows that graph instead, with a type number picked
 * by which grid took the focus. A model name that fails validation keeps the focus.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Input;
using TORVONIXDataModel;
using BrisaTro;
using TORVONIXShared;
using UserControl = System.Windows.Controls.UserControl;
using System.Linq;
using TORVONIXAnalysisOutput;

namespace TalveLio.MainWindowParts
{
  /// <summary>
  ///   Interaction logic for MainWindowInputArea.xaml
  /// </summary>
  public partial class MainWindowInputArea : UserControl
  {
    #region MainWindowInputArea Methods

    private void txtActiveModelName_OnLostFocus(object sender, RoutedEventArgs e)
    {
      if (Validation.GetHasError(sender as DependencyObject))
      {
        e.Handled = true;
        // The refocus is queued on the dispatcher so that it runs after the current focus change
        // has finished, instead of inside the LostFocus handler.
        txtActiveModelName.Dispatcher.BeginInvoke((Action)StayFocused);
      }
    }

    private void StayFocused()
    {
      txtActiveModelName.Focus();
    }

    private void imgTypicalSlab_OnMouseUp(object sender, MouseButtonEventArgs e)
    {
    }

    private void imgULDLoading_OnMouseUp(object sender, MouseButtonEventArgs e)
    {
    }

    private void AnalyseSelected_Click(object sender, RoutedEventArgs e)
    {
      ((WindowViewModelBase) DataContext).AnalyseSelectedModel();
    }

    private void AddLoading_GotFocus(object sender, RoutedEventArgs e)
    {
      // The type number is picked by sender: 3 for gdAddPerLoadings, 4 for gdAddPointLoadings, and
      // 2 for gdAddParLoadings or any other sender. For example, focusing the point grid calls
      // ShowAddLoadingGraph(true, 4).
      int loadingType = 2;
      if (sender == gdAddPerLoadings)
        loadingType = 3;
      if (sender == gdAddPointLoadings)
        loadingType = 4;

      ((WindowViewModelBase)DataContext).ShowAddLoadingGraph(true, loadingType);
    }

    /// <summary>
    /// Besides the loading grids' own LostFocus, EnumVisual attaches this handler to the GotFocus
    /// of other controls, so focusing any of them hides the graph.
    /// </summary>
    private void AddLoading_LostFocus(object sender, RoutedEventArgs e)
    {
      ((WindowViewModelBase)DataContext).ShowAddLoadingGraph(false, 1);
    }

    private void EnumVisual(Object myVisual)
    {
      if (!(myVisual is DependencyObject))
        return;

      foreach (Object child in LogicalTreeHelper.GetChildren((DependencyObject)myVisual))
      {
        if (child is System.Windows.Controls.Control)
        {
          System.Windows.Controls.Control ctrl = (System.Windows.Controls.Control)child;
          ToolTipService.SetShowOnDisabled((System.Windows.Controls.Control)child, true);
          // Only controls with no tooltip or a FlowDocument tooltip are hooked. FlowDocument help
          // appears with no delay, and controls with no tooltip get an empty string so they have a
          // tooltip to open, with a 100 ms delay. Controls with other tooltip content keep their
          // own tooltip.
          if (ctrl.ToolTip == null || ctrl.ToolTip is FlowDocument)
          {
            ToolTipService.SetInitialShowDelay((System.Windows.Controls.Control)child, 0);

            if (ctrl.ToolTip == null)
            {
              ctrl.ToolTip = "";
              ToolTipService.SetInitialShowDelay((System.Windows.Controls.Control)child, 100);
            }

            ((System.Windows.Controls.Control)child).ToolTipOpening += OnToolTipOpening;
          }
        }

        // The loading grids are not descended into, so cells inside them never get the hide
        // handler. The grids themselves still receive the tooltip set-up above, because that runs
        // first.
        if (!m_AddLoadingControls.Contains(child))
        {
          // The listed container and structural types are excluded so that focus passing into them
          // does not hide the graph.
          if (child is System.Windows.Controls.Control && child.GetType() != typeof(Grid) &&
            child.GetType() != typeof(Expander) &&
            child.GetType() != typeof(TabControl) &&
            child.GetType() != typeof(TabItem) &&
            child.GetType() != typeof(ScrollViewer) &&
            child.GetType() != typeof(GroupBox) &&
            child.GetType() != typeof(ScrollBar) &&
            child.GetType() != typeof(Label))
          {
            ((System.Windows.Controls.Control)child).GotFocus += AddLoading_LostFocus;
          }

          EnumVisual(child);
        }
      }
    }

    private void OnToolTipOpening(object sender, ToolTipEventArgs toolTipEventArgs)
    {
      System.Windows.Controls.Control ctrl = (System.Windows.Controls.Control)sender;
      // Marking the event handled suppresses the popup, and the help is shown in txtContextHelp
      // instead.
      toolTipEventArgs.Handled = true;
      if (ctrl.ToolTip != null && ctrl.ToolTip is FlowDocument)
      {
        // The binding is refreshed first so that the FlowDocument shown is the current one.
        // Controls without a FlowDocument fall back to the view model's related-links document.
        ctrl.GetBindingExpression(ToolTipProperty).UpdateTarget();
        txtContextHelp.Document = (FlowDocument)ctrl.ToolTip;
      }
      else
      {
        txtContextHelp.Document = ((WindowViewModelBase)DataContext).ContextHelpManager.RelatedLinks;
      }
    }

    #endregion
  }
}
