/*
 * Builds the model input area, which is a set of collapsible sections chosen by quick-access
 * toggle buttons, with pin checkboxes that keep sections open. It also hosts the diagrams and
 * supports jumping to the input for a named property or error. The constructor registers the three
 * loading grids, and Loaded then hooks tooltips, focus handlers and graph SetFocus events against
 * the WindowViewModelBase DataContext. OpenTab keeps the expanders' visibility, the toggle
 * buttons' checked state and the controller's *_IsExpanded flags in step. Cross-section and
 * loading diagrams take turns in the single CrossAndLoadHost.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Input;
using TORVONIXDataModel;
using BrisaTro;
using TORVONIXShared;
using CheckBox = System.Windows.Controls.CheckBox;
using ListBox = System.Windows.Controls.ListBox;
using TextBox = System.Windows.Controls.TextBox;
using UserControl = System.Windows.Controls.UserControl;
using TORVONIXAnalysisOutput;

namespace TalveLio.MainWindowParts
{
  /// <summary>
  ///   Interaction logic for MainWindowInputArea.xaml
  /// </summary>
  public partial class MainWindowInputArea : UserControl
  {
    /// <summary>
    /// Created once in the constructor and swapped in and out of CrossAndLoadHost by the Refresh
    /// methods, so their state persists between swaps.
    /// </summary>
    public LorvaraTORVONIXCrossSectionGraph CrossSectionGraph;
    public LorvaraTORVONIXAddLoadsGraph AddLoadsGraph;
    /// <summary>
    /// These are the grids whose focus shows the add-loading graph and which EnumVisual does not
    /// descend into. The list must be filled before Loaded runs.
    /// </summary>
    private List<System.Windows.Controls.Control> m_AddLoadingControls = new List<System.Windows.Controls.Control>();

    /// <summary>
    ///   MainWindowInputArea class constructor
    /// </summary>
    public MainWindowInputArea()
    {
      InitializeComponent();

      // This runs after InitializeComponent because it sets named controls, and it leaves only the
      // model-details section open.
      ResetTabs();

      m_AddLoadingControls.Add(gdAddPerLoadings);
      m_AddLoadingControls.Add(gdAddParLoadings);
      m_AddLoadingControls.Add(gdAddPointLoadings);

      foreach (var ctrl in m_AddLoadingControls)
      {
        // Focusing any of the three grids shows the add-loading graph for that grid's type.
        ctrl.GotFocus += AddLoading_GotFocus;
      }

      CrossSectionGraph = new LorvaraTORVONIXCrossSectionGraph();
      AddLoadsGraph = new LorvaraTORVONIXAddLoadsGraph();
    }

    #region MainWindowInputArea events

    /// <summary>
    ///   MainWindowInputArea Loaded event
    /// </summary>
    private void MainWindowInputArea_OnLoaded(object sender, RoutedEventArgs e)
    {
      // When no DataContext exists yet at load, nothing is hooked, not even tooltips or the count
      // lists.
      if (DataContext == null)
        return;

      EnumVisual(tbInputs);

      // Each graph's SetFocus event is forwarded to the view model, which can route it back to
      // this control's SetFocus.
      GeneralArrangementGraph.SetFocus += ((WindowViewModelBase)DataContext).SetFocus;
      CrossSectionGraph.SetFocus += ((WindowViewModelBase)DataContext).SetFocus;
      AddLoadsGraph.SetFocus += ((WindowViewModelBase)DataContext).SetFocus;

      // Each count box offers the choices 0 to 10.
      combParNum.ItemsSource = new[] { 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 };
      combPerNum.ItemsSource = new[] { 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 };
      combPointNum.ItemsSource = new[] { 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 };
    }

    /// <summary>
    /// An input bound to the active model's data was edited: the controller drops the analysis and
    /// validates again, as after an edit of its own inputs.
    /// </summary>
    private void ModelData_SourceUpdated(object sender, DataTransferEventArgs e)
    {
      ((WindowViewModelBase)DataContext).ProjectController.ActiveModelChanged();
    }

    #endregion

    #region Public Methods

    /// <summary>
    /// Sets the start state: model details is the only visible section and the only checked button.
    /// </summary>
    public void ResetTabs()
    {
      //initial tab
      btnQuickAccess_ModelDetails.IsChecked = true;
      btnQuickAccess_GA.IsChecked = false;
      btnQuickAccess_LoadingGA.IsChecked = false;
      btnQuickAccess_Profile.IsChecked = false;
      btnQuickAccess_Slab.IsChecked = false;
      btnQuickAccess_Analysis.IsChecked = false;

      ModelDetails_Expander.Visibility = Visibility.Visible;
      GA_Expander.Visibility = Visibility.Collapsed;
      Loading_Expander.Visibility = Visibility.Collapsed;
      Slab_Expander.Visibility = Visibility.Collapsed;
      Profile_Expander.Visibility = Visibility.Collapsed;
      Analysis_Expander.Visibility = Visibility.Collapsed;
    }

    public void RefreshGeneralArrangementGraph(LorvaraTORVONIXModelData activeModel)
    {
      // A null model leaves the graph showing whatever it showed before.
      if (activeModel == null)
      {
        return;
      }

      GeneralArrangementGraph.UpdateView(activeModel);
      GeneralArrangementGraph.Refresh();
    }

    public void RefreshCrossSectionGraph(LorvaraTORVONIXModelData activeModel)
    {
      if (activeModel == null)
      {
        return;
      }

      // The host is shared with the loading diagram, so the child is replaced only when the other
      // graph is showing, and the caption follows the graph.
      if (CrossAndLoadHost.Child != CrossSectionGraph)
      {
        CrossAndLoadHost.Child = CrossSectionGraph;
      }

      CrossSectionGraph.UpdateView(activeModel);
      CrossSectionGraph.Refresh();
      txtcrossLoadingDiagram.Text = ("Cross-section Details");
    }

    public void RefreshAddLoadGraph(LorvaraTORVONIXModelData activeModel)
    {
      if (activeModel == null)
      {
        return;
      }

      if (CrossAndLoadHost.Child != this.AddLoadsGraph)
      {
        CrossAndLoadHost.Child = this.AddLoadsGraph;
      }

      AddLoadsGraph.UpdateView(activeModel);
      AddLoadsGraph.Refresh();
      txtcrossLoadingDiagram.Text = ("Loading Diagram");
    }

    /// <summary>
    /// The column headers and labels come from the view model. The per and par grids use the kNm
    /// labels and the point grid uses the kN labels.
    /// </summary>
    public void RefreshGridHeaders()
    {
      if (DataContext == null)
        return;

      PerDead.Header = ((WindowViewModelBase)DataContext).DeadLoadLabel_kNm;
      ParDead.Header = ((WindowViewModelBase)DataContext).DeadLoadLabel_kNm;
      PerLive.Header = ((WindowViewModelBase)DataContext).LiveLoadLabel_kNm;
      ParLive.Header = ((WindowViewModelBase)DataContext).LiveLoadLabel_kNm;
      PoDead.Header = ((WindowViewModelBase)DataContext).DeadLoadLabel_kN;
      PoLive.Header = ((WindowViewModelBase)DataContext).LiveLoadLabel_kN;
      lblImpsedDefLoads.Content = ((WindowViewModelBase)DataContext).ImposedDefLabel;
      lblImposedFac.Content = ((WindowViewModelBase)DataContext).ImposedFacLabel;
      lblDeadFac.Content = ((WindowViewModelBase)DataContext).DeadFacLabel;
    }

    #endregion

    /// <summary>
    /// Maps a property name to its input control and opens that control's section. There are three
    /// independent checks: span properties focus a text box and open General Arrangement when it is
    /// enabled; bar, mesh and stud properties focus a box or drop down a combo and open Slab when
    /// it is enabled; and names containing "Load" select the matching loading row. propname must
    /// not be null, because it reaches Contains.
    /// </summary>
    public void SetFocus(string propname)
    {
      if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SupportWidth) ||
          propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SpanLength1) ||
          propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SpanLength2) ||
          propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.DeckPropWidth))
      {
        if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SupportWidth))
        {
          txtSupportWidth.Focus();
        }

        if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SpanLength1))
        {
          txtSide1.Focus();
        }

        if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SpanLength2))
        {
          txtSide2.Focus();
        }

        if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.DeckPropWidth))
        {
          txtDeckPropWidth.Focus();
        }

        if (((WindowViewModelBase)DataContext).ProjectController.GA_IsEnabled)
        {
          // Raising Click acts as if the user pressed the button, and the section is then expanded
          // and scrolled into view.
          btnQuickAccess_GA.RaiseEvent(new RoutedEventArgs(ButtonBase.ClickEvent));
          ((WindowViewModelBase)DataContext).ProjectController.GA_IsExpanded = true;
          GA_Expander.BringIntoView();
        }
      }

      if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.BarData.AxisDistance) ||
               propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.ReinforcementData.MeshCover) ||
               propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.ReinforcementData.MeshType) ||
                propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.BarData)||
                propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.StutData))
      {
        if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.BarData.AxisDistance))
	      {
	      txtBarAxisDis.Focus();
      }

      if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.ReinforcementData.MeshCover))
      {
        txtMeshCover.Focus();
      }

      if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.ReinforcementData.MeshType))
      {
        combMeshType.Focus(); combMeshType.IsDropDownOpen = true;
      }

      if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.BarData))
      {
        combBar.Focus(); combBar.IsDropDownOpen = true;
      }

      if (propname == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.StutData))
      {
        combStud.Focus(); combStud.IsDropDownOpen = true;
      }

      // As with the span group, the section is opened only when the controller reports it as
      // enabled, but the focus change above happens either way.
      if (((WindowViewModelBase)DataContext).ProjectController.Slab_IsEnabled)
      {
        btnQuickAccess_Slab.RaiseEvent(new RoutedEventArgs(ButtonBase.ClickEvent));
        ((WindowViewModelBase)DataContext).ProjectController.Slab_IsExpanded = true;
        Slab_Expander.BringIntoView();
      }
      }

      // A name can contain "Load" without naming a row. In that case no row matches and nothing
      // changes.
      if(propname.Contains("Load"))
      { 
        foreach (DataGrid grid in new DataGrid[]{gdAddParLoadings, gdAddPerLoadings, gdAddPointLoadings})
        {
          foreach (LorvaraTORVONIXLoad load in grid.Items)
          {
            // Row names are "Load_{Type}_{Number}"; for example, a load with Type 3 and Number 2
            // matches "Load_3_2".
            if (String.Format("Load_{0}_{1}", load.Type, load.Number) == propname)
            {
              grid.SelectedItem = load;
              // SelectedIndex is already updated by setting SelectedItem, and the current cell is
              // placed in the third column, so the grid needs at least three columns.
              grid.CurrentCell = new DataGridCellInfo(grid.Items[grid.SelectedIndex], grid.Columns[2]);
              grid.Focus();
              // Only the inner loop ends here, so the remaining grids are still searched.
              break;
            }
          }
        }
      }
    }

    /// <summary>
    ///   Expand buttons Click event
    /// </summary>
    private void ExpandBtn_Click(object sender, RoutedEventArgs e)
    {
      // Unchecking a pin checkbox inside a quick-access button hides that section and unchecks the
      // button, without changing the other sections. Any other click, including checking a pin,
      // reopens the tabs through OpenTab. The type test is exact, so subclasses of CheckBox are
      // not treated as pins.
      if (e.OriginalSource.GetType() == typeof(CheckBox) && ((CheckBox)e.OriginalSource).IsChecked == false)
      {
        if (e.OriginalSource == chkGA)
          GA_Expander.Visibility = Visibility.Collapsed;

        if (e.OriginalSource == chkLoading)
          Loading_Expander.Visibility = Visibility.Collapsed;

        if (e.OriginalSource == chkSlab)
          Slab_Expander.Visibility = Visibility.Collapsed;

        if (e.OriginalSource == chkProfile)
          Profile_Expander.Visibility = Visibility.Collapsed;

        if (e.OriginalSource == chkAnalysis)
          Analysis_Expander.Visibility = Visibility.Collapsed;

        ((ToggleButton)sender).IsChecked = false;
        return;
      }

      OpenTab((ToggleButton)sender);
    }

    /// <summary>
    /// Open the relevent Tab
    /// </summary>
    private void OpenTab(ToggleButton sender)
    {
      ((WindowViewModelBase)DataContext).ProjectController.Details_IsExpanded = false;
      ((WindowViewModelBase)DataContext).ProjectController.GA_IsExpanded = false;
      ((WindowViewModelBase)DataContext).ProjectController.Loading_IsExpanded = false;
      ((WindowViewModelBase)DataContext).ProjectController.Profile_IsExpanded = false;
      ((WindowViewModelBase)DataContext).ProjectController.Analysis_IsExpanded = false;
      ((WindowViewModelBase)DataContext).ProjectController.Slab_IsExpanded = false;

      // All flags and buttons are cleared first, so that the state set below depends only on the
      // pins and the chosen button.
      btnQuickAccess_ModelDetails.IsChecked = false;
      btnQuickAccess_GA.IsChecked = false;
      btnQuickAccess_LoadingGA.IsChecked = false;
      btnQuickAccess_Profile.IsChecked = false;
      btnQuickAccess_Slab.IsChecked = false;
      btnQuickAccess_Analysis.IsChecked = false;

      // Model details has no pin, so it is visible only when its own button was chosen. Each other
      // section is visible when it is pinned or chosen. For example, with chkLoading pinned,
      // choosing GA shows both GA and Loading.
      ModelDetails_Expander.Visibility = (sender == btnQuickAccess_ModelDetails) ? Visibility.Visible : Visibility.Collapsed;
      GA_Expander.Visibility = chkGA.IsChecked == true || sender == btnQuickAccess_GA ? Visibility.Visible : Visibility.Collapsed;
      Loading_Expander.Visibility = chkLoading.IsChecked == true || sender == btnQuickAccess_LoadingGA ? Visibility.Visible : Visibility.Collapsed;
      Slab_Expander.Visibility = chkSlab.IsChecked == true || sender == btnQuickAccess_Slab ? Visibility.Visible : Visibility.Collapsed;
      Profile_Expander.Visibility = chkProfile.IsChecked == true || sender == btnQuickAccess_Profile ? Visibility.Visible : Visibility.Collapsed;
      Analysis_Expander.Visibility = chkAnalysis.IsChecked == true || sender == btnQuickAccess_Analysis ? Visibility.Visible : Visibility.Collapsed;

      // The buttons mirror visibility, so pinned sections stay checked. In the example, both the
      // GA and Loading buttons end up checked.
      btnQuickAccess_ModelDetails.IsChecked = (ModelDetails_Expander.Visibility == Visibility.Visible);
      btnQuickAccess_GA.IsChecked = (GA_Expander.Visibility == Visibility.Visible);
      btnQuickAccess_LoadingGA.IsChecked = (Loading_Expander.Visibility == Visibility.Visible);
      btnQuickAccess_Profile.IsChecked = (Profile_Expander.Visibility == Visibility.Visible);
      btnQuickAccess_Slab.IsChecked = (Slab_Expander.Visibility == Visibility.Visible);
      btnQuickAccess_Analysis.IsChecked = (Analysis_Expander.Visibility == Visibility.Visible);

      // Only the chosen section is expanded in the controller; pinned sections are shown but stay
      // collapsed.
      if (sender == btnQuickAccess_ModelDetails)
      {
        ((WindowViewModelBase)DataContext).ProjectController.Details_IsExpanded = true;
      }

      if (sender == btnQuickAccess_GA)
      {
        ((WindowViewModelBase)DataContext).ProjectController.GA_IsExpanded = true;
      }

      if (sender == btnQuickAccess_LoadingGA)
      {
        ((WindowViewModelBase)DataContext).ProjectController.Loading_IsExpanded = true;
      }

      if (sender == btnQuickAccess_Profile)
      {
        ((WindowViewModelBase)DataContext).ProjectController.Profile_IsExpanded = true;
      }

      if (sender == btnQuickAccess_Slab)
      {
        ((WindowViewModelBase)DataContext).ProjectController.Slab_IsExpanded = true;
      }

      if (sender == btnQuickAccess_Analysis)
      {
        ((WindowViewModelBase)DataContext).ProjectController.Analysis_IsExpanded = true;
      }
    }

    /// <summary>
    /// Datagrid Error double click event
    /// </summary>
    private void ErrorList_MouseDClick(object sender, MouseButtonEventArgs e)
    {
      // Double-clicking an error makes its model active and opens the section that matches its
      // Source text. A section is opened only when its button is enabled.
      if (dgError.SelectedItem != null && dgError.SelectedItem is ErrorListDataEntry)
      {
        ErrorListDataEntry err = (ErrorListDataEntry)dgError.SelectedItem;

        ((WindowViewModelBase)DataContext).ProjectController.ActiveModel = err.Model;

        // Sources other than the four listed, and disabled sections, leave the tabs as they were
        // after the model switch.
        if (err.Source == "General Arrangement" && btnQuickAccess_GA.IsEnabled)
        {
          OpenTab(btnQuickAccess_GA);
        }

        if (err.Source == "Loading" && btnQuickAccess_LoadingGA.IsEnabled)
        {
          OpenTab(btnQuickAccess_LoadingGA);
        }

        if (err.Source == "Reinforcement" && btnQuickAccess_Slab.IsEnabled)
        {
          OpenTab(btnQuickAccess_Slab);
        }

        if (err.Source == "Analysis" && btnQuickAccess_Analysis.IsEnabled)
        {
          OpenTab(btnQuickAccess_Analysis);
        }
      }
    }
  }
}
