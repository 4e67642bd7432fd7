/*
 * Runs the main window of a slab and span calculation program. One project controller handles
 * every command: new, open, save, save as, template, add, copy or remove a calculation, and
 * analyse. The constructor creates that controller with a design-code confirmation callback and a
 * property-change handler. Changes the controller raises arrive in Child_PropertyChanged, which
 * updates image sources, tabs, reports and charts. It then passes the property name to
 * RefreshInputGraphics and RefreshValidationResults, so only the dependent graphs are redrawn.
 * Project-wide loads hold those redraws with SuspendRefreshActions(true) and release them in a
 * finally block, which forces one full redraw.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using TORVONIXAnalysisOutput;
using ZenleRio.IO;
using ZenleRio.UIControllers;
using TORVONIXDataModel;
using TalveLio.MainWindowParts;
using BrisaTro;
using TORVONIXRegistration;
using TORVONIXShared;
using TORVONIXStyle;
using Microsoft.Win32;
using System.Windows.Media;

namespace TalveLio
{
	/// <summary>
	/// Also implements IDataErrorInfo, so bound name fields show a message when a calculation name
	/// repeats; only the two names in ValidatedProperties are checked.
	/// </summary>
	public class MainWindowViewModel : WindowViewModelBase, IDisposable, IDataErrorInfo
	{
		/// <summary>
		/// When not empty at construction, OpenProjectOnStartUp opens this path ahead of the
		/// recent-file list.
		/// </summary>
		public static string FileNameArg;

		#region Private Fields

		private bool m_IsProjectTabSelected;
		private bool m_IsFullReportTabSelected;
		private bool m_IsOutputSummaryTabSelected;
		private string m_NewModelName;
		private string m_fileName;
		/// <summary>
		/// While true, RefreshInputGraphics and RefreshValidationResults return at once, so a
		/// project load doesn't redraw graphs for each property change it raises.
		/// </summary>
		private bool m_SuspendRefreshActions;
		/// <summary>
		/// Set once a file with the "._sw" extension has been opened. It sends SaveProject into
		/// Save As and makes CloseProject ask to save even without edits. A successful Save As or a
		/// new project clears it.
		/// </summary>
		private bool sw_previousVersion;
		/// <summary>
		/// Property names checked by GetValidationError; they are taken from lambda expressions, so
		/// a rename keeps them in step.
		/// </summary>
		private static readonly string[] ValidatedProperties = { LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.NewModelName), LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.ActiveModelName) };

		private bool _isBusy;

		private const string UNSAVEDFILE = "Unsaved File";

		#endregion

		#region Public Properties

		public MainWindow MyWindow { get; private set; }

		#endregion

		#region public properties

		#region UI element properties

		public object TopAncestor { get; set; }

		public object SaveChangesDialog { get; set; }
		public string StatusBarLabel { get; set; }

		#endregion

		#region Basic Data Input
		#endregion

		#region Member Dimensions

		#endregion

		#region Reinforcement

		#endregion

		#region General

		/// <summary>
		/// Releasing the hold redraws everything, because an empty property name matches every
		/// branch of both refresh methods.
		/// </summary>
		public void SuspendRefreshActions(bool value)
		{
			m_SuspendRefreshActions = value;
			if (!value)
			{
				RefreshInputGraphics("");
				RefreshValidationResults("");
			}
		}

		public string FileName
		{
			get
			{
				return m_fileName;
			}
			set
			{
				m_fileName = value;
				// A null or empty name shows "Unsaved File"; otherwise the path goes through
				// PathCompactPathEx with a limit of 80. StatusBarLabel is an auto-property, so its
				// change is raised by hand.
				StatusBarLabel = "File Name: " + (string.IsNullOrEmpty(m_fileName) ? UNSAVEDFILE : LorvaraTORVONIXSharedFun.PathCompactPathEx(m_fileName, 80));
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.StatusBarLabel));
			}
		}

		public string TypicalSlabImageSource
		{
			get
			{
				// Builds a pack URI into the style assembly's images; the active model's profile
				// depth picks the picture, for example depth 60 gives MetFloor60.gif.
				string depth = ProjectController.ActiveModel.GetProfileDepth().ToString();
				return string.Format("pack://application:,,,/TORVONIXStyle;component/Images/MetFloor{0}.gif", depth);
			}
		}

		public string TypicalProfileImageSource
		{
			get
			{
				string depth = ProjectController.ActiveModel.GetProfileDepth().ToString();
				// ProfileThk is scaled by ten and written with at least two digits: 0.9 gives "09"
				// and 1.2 gives "12", so depth 60 and 0.9 give MetFloor60_09l.gif.
				string thickness = string.Format("{0:00}", ProjectController.ProfileThk*10);
				return string.Format("pack://application:,,,/TORVONIXStyle;component/Images/MetFloor{0}_{1}l.gif", depth, thickness);
			}
		}

		/// <summary>
		/// Single span gives S1L{n} and multi span gives S3L{n}. Double span gives S201L, S211L or
		/// S222L when span 1 equals, exceeds or is shorter than span 2. For example, double spans
		/// of 5 and 4 with loading type 2 give S211L2.png. Any other span type leaves only the
		/// folder path.
		/// </summary>
		public void UpdateTypicalImageSource(int loadingtype)
		{
			string uri = "pack://application:,,,/TORVONIXStyle;component/Images/";
			if (ProjectController.ActiveModel.SpanData.SpanType == TORVONIXShared.DataStructure.LorvaraTORVONIXSpanType.SINGLESPAN)
			{
				uri += string.Format("S1L{0}.png", loadingtype);
			}
			else if (ProjectController.ActiveModel.SpanData.SpanType == TORVONIXShared.DataStructure.LorvaraTORVONIXSpanType.MULTISPAN)
			{
				uri += string.Format("S3L{0}.png", loadingtype);
			}
			else if (ProjectController.ActiveModel.SpanData.SpanType == TORVONIXShared.DataStructure.LorvaraTORVONIXSpanType.DOUBLESPAN)
			{
				if (ProjectController.ActiveModel.SpanData.SpanLength1 == ProjectController.ActiveModel.SpanData.SpanLength2)
					uri += string.Format("S201L{0}.png", loadingtype);
				else if (ProjectController.ActiveModel.SpanData.SpanLength1 > ProjectController.ActiveModel.SpanData.SpanLength2)
					uri += string.Format("S211L{0}.png", loadingtype);
				else
					uri += string.Format("S222L{0}.png", loadingtype);
			}
			TypicalLoadingImageSource = uri;

			// Types 2, 3 and 4 replace the default title; type 1 and any other value keep "Typical
			// UDL".
			TypicalLoadingImageTitle = "Typical UDL";
			if (loadingtype == 2)
				TypicalLoadingImageTitle = "Typical Parallel Load";
			if (loadingtype == 3)
				TypicalLoadingImageTitle = "Typical Perpendicular Load";
			if (loadingtype == 4)
				TypicalLoadingImageTitle  = "Typical Point Load";

			// Both are plain auto-properties, so bindings learn of the change only through these
			// calls.
			OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.TypicalLoadingImageSource));
			OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.TypicalLoadingImageTitle));
		}

		public string TypicalLoadingImageTitle { get; set; }

		public string TypicalLoadingImageSource { get; set; }


		public bool IsProjectTabSelected
		{
			get
			{
				return m_IsProjectTabSelected;
			}
			set
			{
				m_IsProjectTabSelected = value;
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsProjectTabSelected));
				// Selecting the project tab hides the output panel, and deselecting passes false.
				// The setter calls into the window, so MyWindow must be set before the first
				// assignment, as the constructor does.
				MyWindow.HideOutputPanel(value);
			}
		}

		public bool IsOutputSummaryTabSelected
		{
			get
			{
				return m_IsOutputSummaryTabSelected;
			}
			set
			{
				m_IsOutputSummaryTabSelected = value;
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsOutputSummaryTabSelected));
			}
		}

		public bool IsFullReportTabSelected
		{
			get
			{
				return m_IsFullReportTabSelected;
			}
			set
			{
				m_IsFullReportTabSelected = value;
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsFullReportTabSelected));
				// Opening the full report tab refreshes the report without clearing it first.
				if (value)
					RefreshReport(false);
			}
		}

		public string ActiveModelName
		{
			get
			{
				return ProjectController.ActiveModel.Name;
			}
			set
			{
				// Writes straight to the active model; the uniqueness check runs through
				// IDataErrorInfo and does not block the write.
				ProjectController.ActiveModel.Name = value;
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.ActiveModelName));
			}
		}

		public string NewModelName
		{
			get
			{
				return m_NewModelName;
			}
			set
			{
				m_NewModelName = value;
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.NewModelName));
				// The add button's state is derived from NewModelName, so its change is raised as
				// well.
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsNewModelBtnEnabled));
			}
		}

		public bool IsNewModelBtnEnabled
		{
			get
			{
				return !string.IsNullOrEmpty(NewModelName);
			}
		}

		public bool IsDelModelBtnEnabled
		{
			get
			{
				// The last calculation can't be deleted. Methods that add or remove models raise
				// this property by hand.
				return ProjectController.Models.Count > 1;
			}
		}

		public bool IsBusy
		{
			get { return _isBusy; }
			set
			{
				// Raises only on a real change, so the repeated false in finally blocks raises
				// nothing.
				if (value != _isBusy)
				{
					_isBusy = value;
					OnPropertyChanged("IsBusy");
				}
			}
		}


		#endregion

		#endregion

		#region constructors

		public MainWindowViewModel(MainWindow mainWindow)
		{
			MyWindow = mainWindow;
			// The controller calls ConfirmCodeChangeAction before a design-code switch and reports
			// its property changes to Child_PropertyChanged.
			ProjectController = new LorvaraTORVONIXProjectController(ConfirmCodeChangeAction, this.Child_PropertyChanged);
			ContextHelpManager.ProjectController = ProjectController;
			// A blank project exists before any file is opened, so getters that read ActiveModel
			// have data.
			ProjectController.CreateNewProject();
			IsProjectTabSelected = true;
			IsFullReportTabSelected = false;
			IsOutputSummaryTabSelected = true;
			m_NewModelName = "";
			StatusBarLabel = "File Name: " + UNSAVEDFILE;
			// Runs last, after the blank project and tab states are set, and may replace the blank
			// project with a file.
			OpenProjectOnStartUp();
		}


		#endregion

		#region public methods

		public void CopyActiveCalc()
		{
			// The copy is appended to Models, so the last element is the new copy and becomes
			// active.
			ProjectController.CopyActiveModel();
			// Leaving the project tab shows the output panel again.
			IsProjectTabSelected = false;
			ProjectController.ActiveModel = ProjectController.Models[ProjectController.Models.Count - 1];
			((MainWindowInputArea)MyWindow.FindName("InputArea")).ResetTabs();
			ProjectController.Details_IsExpanded = true;
			OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsDelModelBtnEnabled));
		}

		public void AddNewModel()
		{
			OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.NewModelName));
			// A unique name typed for the new calculation is used; otherwise the first unused
			// "Calculation n" is taken, for example "Calculation 2" after it was deleted.
			var name = (NewModelName ?? "").Trim();
			// Matching trims stored names and ignores case, so a stored " calculation 2 " counts
			// as taken for "Calculation 2".
			for (int n = 1; name == "" || ProjectController.Models.Any(m => m.Name.Trim().ToLower() == name.ToLower()); n++)
				name = "Calculation " + n;
			ProjectController.AddNewModel(name);
			// Clearing the field also disables the add button through the NewModelName setter.
			NewModelName = "";
			IsProjectTabSelected = false;
			ProjectController.ActiveModel = ProjectController.Models[ProjectController.Models.Count - 1];
			((MainWindowInputArea)MyWindow.FindName("InputArea")).ResetTabs();
			ProjectController.Details_IsExpanded = true;
			OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsDelModelBtnEnabled));
		}

		public void RemoveModel(object model)
		{
			if (DelModelMessage() == MessageBoxResult.Yes)
			{
				// The view passes the model as object; anything other than
				// LorvaraTORVONIXModelData makes the cast throw.
				ProjectController.RemoveModel((LorvaraTORVONIXModelData)model);
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsDelModelBtnEnabled));
				// An empty name matches every case in RefreshValidationResults, so the whole error
				// list is rebuilt.
				RefreshValidationResults("");
			}
		}


		public void AddNewProject(string templatePath)
		{
			try
			{
				MyWindow.Cursor = Cursors.Wait;
				SuspendRefreshActions(true);
				// The same close rule as in OpenProject applies. Cancel ends here, and the finally
				// block still lifts the refresh hold and clears the reports.
				var answer = CloseProject();
				if (answer == MessageBoxResult.Cancel)
					return;
				// An empty path, or one that no longer exists, falls back to a blank project.
				if (templatePath != "" && File.Exists(templatePath))
				{
					ProjectController.OpenProject(templatePath, false);
				}
				else
				{
					ProjectController.CreateNewProject();
				}
				// The template becomes a new unsaved project: the name is cleared so the next save
				// asks for a path and doesn't write over the template.
				FileName = "";
				sw_previousVersion = false;
			}
			finally
			{
				MyWindow.Cursor = null;
				SuspendRefreshActions(false);
				// The reports of every model are cleared, also when Cancel kept the old project.
				ClearReports(ProjectController.Models.ToArray());
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsDelModelBtnEnabled));
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsNewModelBtnEnabled));
			}
		}

		public void SaveProject()
		{
			try
			{
				MyWindow.Cursor = Cursors.Wait;
				// Unsaved projects and files from the "._sw" format go through the Save As dialog;
				// the return still runs the finally block.
				if (string.IsNullOrEmpty(FileName) || sw_previousVersion)
				{
					SaveAsProject(false);
					return;
				}
				ProjectController.SaveProject(FileName);
			}
			finally
			{
				MyWindow.Cursor = null;
			}
		}

		public MessageBoxResult CloseProject()
		{
			MessageBoxResult result;
			// Yes saves before returning, and No or Cancel return as given. With nothing to save
			// the result is No, which lets callers go on.
			if (sw_previousVersion || ProjectController.HasProjectDataChanged)
			{
				result = sw_previousVersion ? ShowSavePreviousVersionMessage() : ShowSaveMessage();
				if (result == MessageBoxResult.Yes)
				{
					SaveProject();
				}
			}
			else
			{
				result = MessageBoxResult.No;
			}
			return result;
		}

		public void SaveAsProject(bool saveAs)
		{
			var saved = false; // flag for if model has been saved
			try
			{
				MyWindow.Cursor = Cursors.Wait;
				var saveDlg = new System.Windows.Forms.SaveFileDialog();
				saveDlg.Title = @"Save the current project" + (saveAs ? @" as" : "");
				saveDlg.Filter = @"TORVONIX MetFloor Files|*.cmfx";
				saveDlg.FileName = Path.GetFileNameWithoutExtension(FileName);
				// The current file's name, without folder or extension, is offered as the default.
				saveDlg.InitialDirectory = GetFolderLocation();
				if (saveDlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					FileName = saveDlg.FileName;
					if (string.IsNullOrEmpty(FileName)) return;
					ProjectController.SaveProject(FileName);
					saved = true;
				}
			}
			finally
			{
				MyWindow.Cursor = null;

				// Only if there is a file created
				if (saved)
				{
					MyWindow.Menu.RecentFileList.InsertFile(FileName);
					// Once a file exists, all reports are cleared and the active one is rebuilt.
					// Clearing sw_previousVersion lets later saves write straight to the new file.
					ClearReports(ProjectController.Models.ToArray());
					RefreshReport(true);
					sw_previousVersion = false;
				}
			}
		}

		/// <summary>
		/// Writes the project to a chosen file and adds it to the template list that AddNewProject
		/// can load. FileName is not changed, so later saves still go to the open file.
		/// </summary>
		public void SaveAsTemplate()
		{
			var saveDlg = new System.Windows.Forms.SaveFileDialog();
			saveDlg.Title = @"Save the current project as a new template";
			saveDlg.Filter = @"TORVONIX MetFloor Files|*.cmfx";
			saveDlg.FileName = Path.GetFileNameWithoutExtension(FileName);

			if (saveDlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				var templateFile = saveDlg.FileName;
				if (string.IsNullOrEmpty(templateFile)) return;
				ProjectController.SaveProject(templateFile);
				MyWindow.Menu.TemplateList.InsertFile(templateFile);
				MessageBox.Show(MyWindow, "A new  template is successfully created.\nSaved templates can be found under File|New menu", "Save as template", MessageBoxButton.OK, MessageBoxImage.Asterisk);
			}
		}

		public void OpenRecentProject(string fileName)
		{
			// Skips the file dialog but still asks to save the open project; the recent path is
			// applied only after that prompt.
			OpenProject(false, true, false, fileName);
		}

		public void OpenProjectOnStartUp()
		{
            
			// A path given at start comes first. Otherwise the newest recent file is opened only
			// if the setting allows it and the file still exists.
			if (!string.IsNullOrEmpty(FileNameArg))
			{
				FileName = FileNameArg;
			}
			else if (Properties.Settings.Default.AutomaticallyLoadLastProject &&
					MyWindow.Menu.RecentFileList.RecentFiles.Count > 0)
			{
                if (File.Exists(MyWindow.Menu.RecentFileList.RecentFiles[0]))
                {
                    FileName = MyWindow.Menu.RecentFileList.RecentFiles[0];
                }
                else
                {
                    return;
                }
			}
			else
			{
				return;
			}
			// ignoreMsg skips the save prompt for the blank start project, and ignoreDlg loads
			// FileName as set above.
			OpenProject(true, true, true);
		}

		/// <summary>
		/// ignoreMsg skips the close prompt, and ignoreDlg skips the open dialog and uses
		/// recentFile or the current FileName. isStartup makes a refused file leave the name empty
		/// instead of restoring the previous one.
		/// </summary>
		public void OpenProject(bool ignoreMsg, bool ignoreDlg, bool isStartup = false, string recentFile = null)
		{
			var prevFileName = FileName;
			try
			{

				SuspendRefreshActions(true);
				var answer = ignoreMsg ? MessageBoxResult.None : CloseProject();
				// Yes means the close prompt already saved; only Cancel stops a new project from
				// loading. This method and AddNewProject follow the same rule.
				if (answer == MessageBoxResult.Cancel)
					return;
				// With the dialog skipped, the load goes ahead as if OK were pressed; a cancelled
				// dialog leaves None, which skips the load.
				var result = ignoreDlg ? MessageBoxResult.OK : MessageBoxResult.None;
				if (!ignoreDlg)
				{
					var openDlg = new System.Windows.Forms.OpenFileDialog();
					openDlg.Title = @"Open TORVONIX project file";
					openDlg.Filter = @"TORVONIX MetFloor Files|*.cmfx;*._sw";
					openDlg.InitialDirectory = GetFolderLocation();
					if (openDlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						FileName = openDlg.FileName;
						result = MessageBoxResult.OK;
					}
				}
				else if (recentFile != null)
				{
					// A recent file is named only after the close step, so a save there never
					// writes over it.
					FileName = recentFile;
				}

                // The grade check runs only when a file is about to be loaded; answering No keeps
                // the current project and its name.
                bool containsUnsupportedProfile = result == MessageBoxResult.OK && ProjectController.HasUnsupportedProfileGrades(FileName);
				if (containsUnsupportedProfile && MessageBox.Show("The input file contains a steel grade which is not supported in the installed version of the software. " +
				                "Please contact TORVONIX for more details.\nWould you like to open the file using the default supported grade? ", "Reset", MessageBoxButton.YesNo,MessageBoxImage.Question) == MessageBoxResult.No)
					{
						FileName = isStartup ? "" : prevFileName;
						result = MessageBoxResult.Cancel; //skip load project
					}
                
                // An empty FileName is never loaded, for example on the ignoreDlg path when no
                // name was set.
                if (result == MessageBoxResult.OK && FileName != string.Empty)
                {
					MyWindow.Cursor = Cursors.Wait;
					ProjectController.OpenProject(FileName, containsUnsupportedProfile);
					// Files in the "._sw" format set the flag that later forces Save As under a
					// new name.
					if (Path.GetExtension(FileName) == "._sw")
						sw_previousVersion = true;
					IsProjectTabSelected = false;
					MyWindow.Menu.RecentFileList.InsertFile(FileName);
				}
				
			}
			catch (LorvaraTORVONIXVersionException v)
			{
				MessageBox.Show(v.Message, "File format", MessageBoxButton.OK, MessageBoxImage.Asterisk);
				// The refused file is not loaded, so the name goes back to the project still open.
				FileName = isStartup ? "" : prevFileName;
			}
			finally
			{
				MyWindow.Cursor = null;
				SuspendRefreshActions(false);
				// Runs on every path, including Cancel and the version error, and clears the
				// reports of every model now in the controller.
				ClearReports(ProjectController.Models.ToArray());
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsDelModelBtnEnabled));
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.IsNewModelBtnEnabled));
			}
		}

		public void ShutDown()
		{
			MyWindow.Close();
		}

		/// <summary>
		/// Analysis needs three things: the controller's check must pass, any warning prompt must
		/// get Yes, and the input summary dialog must be accepted. Closing the summary without OK
		/// (null or false) ends without analysing.
		/// </summary>
		public override void AnalyseSelectedModel()
		{
			try
			{
				bool hasErrors, isFinished, hasWarnings;
				if (ProjectController.CanAnalyseActiveModel(out hasErrors, out isFinished, out hasWarnings))
				{
					var answer = MessageBoxResult.Yes;
					if (hasWarnings)
					{
						answer = MessageBox.Show(
							"There are warning messages. Do you like to continue to analyse?",
							LorvaraTORVONIXStringResMan.MainWinTitle,
							MessageBoxButton.YesNo,
							MessageBoxImage.Asterisk);
					}

					if (answer == MessageBoxResult.Yes)
					{
					    var r = new InputSummary
					    {
					        DataContext =
					            new SummaryWindowViewModel(ProjectController.Project, ProjectController.ActiveModel),
					        Owner = MyWindow,
					    }.ShowDialog();
                        
					    if (r==null||!(bool)r)
					    {
					        return;
					    }
					    MyWindow.Cursor = Cursors.Wait;
						IsBusy = true;
						ProjectController.AnalyseActiveModel();
						RefreshReport(true);
						// An output column collapsed to zero width opens to 40% of the window, for
						// example 480 pixels of 1200, so the new results can be seen.
						if (MyWindow.OutputAreaCol.ActualWidth == 0)
						{
							MyWindow.OutputAreaCol.Width = new GridLength(MyWindow.ActualWidth * 0.4);
						}
					}
				}
				else
				{
					// Each failed condition has its own message, so both may appear in turn.
					if (!hasErrors)
					{
						MessageBox.Show(
							"Please clear error messages before analysis.",
							LorvaraTORVONIXStringResMan.MainWinTitle,
							MessageBoxButton.OK,
							MessageBoxImage.Asterisk);
					}
					if (!isFinished)
					{
						MessageBox.Show(
							"Please visit all input pages before analysis.",
							LorvaraTORVONIXStringResMan.MainWinTitle,
							MessageBoxButton.OK,
							MessageBoxImage.Asterisk);
					}
				}
			}
			finally
			{
				// IsBusy returns to false on every path, including an exception from the analysis.
				MyWindow.Cursor = null;
				IsBusy = false;
			}
		}

		public void AnalyseAllModels()
		{
			try
			{
				bool hasErrors, isFinished, hasWarnings;
				// The check does not block here: models that can't be analysed only lead to a
				// prompt before the rest are analysed.
				ProjectController.CanAnalyseAllModel(out hasErrors, out isFinished, out hasWarnings);
				var answer = MessageBoxResult.Yes;
				// When the first prompt appears, the warning prompt is skipped.
				if (isFinished == false || hasErrors == false)
				{
					answer = MessageBox.Show(
						"Please note that not all calculations can be analysed because they are either not valid or not visited. Do you like to continue to analyse the visited and valid calculations only?",
					    LorvaraTORVONIXStringResMan.MainWinTitle,
						MessageBoxButton.YesNo,
						MessageBoxImage.Asterisk);
				}
				else if (hasWarnings)
				{
					answer = MessageBox.Show(
						"There are warning messages. Do you like to continue to analyse?",
						LorvaraTORVONIXStringResMan.MainWinTitle,
						MessageBoxButton.YesNo,
						MessageBoxImage.Asterisk);
				}
				if (answer == MessageBoxResult.Yes)
				{
					MyWindow.Cursor = Cursors.Wait;
					IsBusy = true;
					ProjectController.AnalyseAllModels();
					RefreshReport(true);
					if (MyWindow.OutputAreaCol.ActualWidth == 0)
					{
						MyWindow.OutputAreaCol.Width = new GridLength(MyWindow.ActualWidth * 0.4);
					}
				}
			}
			finally
			{
				MyWindow.Cursor = null;
				IsBusy = false;
			}
		}

		public void ShowCalculator()
		{
			try
			{
				// Start the child process.
				Process p = Process.Start("calc.exe");
				// Waits until the calculator is ready for input so that its main window handle
				// exists; without a window the method ends.
				p.WaitForInputIdle();
				p.Refresh();
				if (p.MainWindowHandle == IntPtr.Zero)
					return;
				// -1 is the Win32 HWND_TOPMOST value, so the calculator stays above other windows.
				// IgnoreResize keeps its size, so only position 0,0 and the z-order are set.
				LorvaraTORVONIXSharedFun.SetWindowPos(p.MainWindowHandle, (IntPtr)(-1), 0, 0, 0, 0,
					LorvaraTORVONIXSharedFun.SetWindowPosFlags.IgnoreResize);
			}
			catch (Exception e)
			{
				// Any failure to start or place the calculator is shown in a message box instead
				// of being thrown.
				MessageBox.Show(e.Message);
			}
		}

		public void ShowReport()
		{
			var reportWindow = new ReprtingWindow(this);
			reportWindow.ShowDialog();
		}

		public void ShowTechHelp()
		{
			try
			{
				Process.Start(LorvaraTORVONIXStringResMan.TechnicalHelpFilePath);
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message);
			}
		}

		public void CheckSoftwareUpdate()
		{
			CMFRPU.Instance.CheckForUpdate(false);
		}
		#endregion

		#region private methods

		private MessageBoxResult ShowSaveMessage()
		{
			return MessageBox.Show(string.Format("Do you want to save the changes to the project?"), LorvaraTORVONIXStringResMan.MainWinTitle, MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation);
		}

		private MessageBoxResult ShowSavePreviousVersionMessage()
		{
			return MessageBox.Show(string.Format("The opened file was created in an older version of the software. Please save the project under a new name.\nDo you want to save the changes to the project?"), LorvaraTORVONIXStringResMan.MainWinTitle, MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation);
		}

		private MessageBoxResult DelModelMessage()
		{
			return MessageBox.Show(string.Format("Are you sure you want to delete the selected calculation from this project?"), LorvaraTORVONIXStringResMan.MainWinTitle, MessageBoxButton.YesNo, MessageBoxImage.Exclamation);
		}


		public void UpdateOutputCharts()
		{
			var bm = (LineChartControl.LineChartControlLib) MyWindow.OutputArea.FindName("BendingMomentChart");
			var sf = (LineChartControl.LineChartControlLib) MyWindow.OutputArea.FindName("ShearChart");
			var df = (LineChartControl.LineChartControlLib) MyWindow.OutputArea.FindName("DefChart");
			// Charts are filled only for an analysed model that is not permanent shuttering;
			// otherwise their data lists are emptied.
			if (ProjectController.IsAnalysed&&!(bool)ProjectController.IsPermanentShuttering)
			{
				ImageUtilities.UpdateOutputCharts(bm, ProjectController.Output.BendingMomentDiagramData, "kNm");
				ImageUtilities.UpdateOutputCharts(sf, ProjectController.Output.ShearDiagramData, "kN");
				ImageUtilities.UpdateOutputCharts(df, ProjectController.Output.DeflectionDiagramData, "mm");
				// Nudging each width by a tiny amount makes WPF lay the charts out again, which
				// redraws them with the new data.
				bm.Width += .00001;
				sf.Width += .00001;
				df.Width += .00001;
			}
			else
			{
				bm.DataCollection.DataList.Clear();
				sf.DataCollection.DataList.Clear();
				df.DataCollection.DataList.Clear();
			}
		}

		#endregion

		#region IWindow Impementation

		public override void SetFocus(string propname)
		{
			var area = (MainWindowInputArea) MyWindow.FindName("InputArea");
			// Returns quietly if no element named InputArea is found.
			if (area == null) return;
			area.SetFocus(propname);
		}

		public System.Drawing.Image CrossSectionGraphImg()
		{
			return ((MainWindowInputArea)MyWindow.FindName("InputArea")).CrossSectionGraph.ToImage();
		}

		/// <summary>
		/// b true draws the added-load graph and false the cross-section graph; in both cases the
		/// typical loading picture follows loadingType.
		/// </summary>
		public override void ShowAddLoadingGraph(bool b,int loadingType)
		{
			if (b)
				((MainWindowInputArea)MyWindow.FindName("InputArea")).RefreshAddLoadGraph(ProjectController.ActiveModel);
			else
				((MainWindowInputArea)MyWindow.FindName("InputArea")).RefreshCrossSectionGraph(ProjectController.ActiveModel);
			UpdateTypicalImageSource(loadingType);
		}
		#endregion

		#region IDisposable Implement


		public void Dispose()
		{
			OnDispose();
		}


		/// <summary>
		/// Empty hook for subclasses; Dispose only calls it.
		/// </summary>
		protected virtual void OnDispose()
		{
		}

		#endregion

		#region IDataErrorInfo Implementation

		string IDataErrorInfo.Error
		{
			get
			{
				// No object-level error is reported, only per-property errors.
				return null;
			}
		}

		string IDataErrorInfo.this[string propertyName]
		{
			get
			{
				return GetValidationError(propertyName);
			}
		}

		/// <summary>
		/// Finds if a property has an error. Only calculate properties are validated
		/// </summary>
		string GetValidationError(string propertyName)
		{
			// Any property outside ValidatedProperties has no error.
			if (Array.IndexOf(ValidatedProperties, propertyName) < 0)
			{
				return null;
			}

			if (propertyName == LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.NewModelName))
			{
				// The typed name is trimmed but stored names are not, and case is ignored: typing
				// " Calc 1 " is flagged when a model is named "calc 1".
				var inputName = NewModelName.Trim();
				var result =
					ProjectController.Project.Models.Any(item => item.Name.ToLower() == inputName.ToLower())
						? "Please enter a unique name for the new calculation"
						: null;
				return result;
			}
			if (propertyName == LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.ActiveModelName))
			{
				var inputName = ActiveModelName.Trim();
				var result =
					ProjectController.Project.Models.Any(item => item.Name.ToLower() == inputName.ToLower() && item != ProjectController.ActiveModel)
						? "Please enter a unique name for the new calculation"
						: null;
				return result;
			}
			return null;
		}




		#endregion

		#region private methods

		/// <summary>
		/// Goes through the report control of the window's OutputArea.
		/// </summary>
		private void ClearReports(LorvaraTORVONIXModelData[] models)
		{
			((MainWindowOutputArea)MyWindow.FindName("OutputArea")).ReportArea.ClearReport(models);
		}

		private void RefreshReport(bool clear)
		{
			// True empties only the active model's report before the refresh.
			if (clear)
			{
				ClearReports(new[] { ProjectController.ActiveModel });
			}
			((MainWindowOutputArea)MyWindow.FindName("OutputArea")).ReportArea.Refresh();
		}

		private void RefreshInputGraphics(string propertyName)
		{

			// Skipped while refreshes are held or while the controller is switching the active
			// model.
			if (m_SuspendRefreshActions || ProjectController.IsChangingActiveModel()) return;

			// Each group lists the properties one graph depends on; an empty name or an
			// active-model change redraws all three graphs.
			if (propertyName == "" ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ActiveModel) ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanType) ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanLength1) ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanLength2) ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SlabContinuity) ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SupportWidth) ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DeckPropWidth) ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DeckProppingNumber)
			   )
			{
				((MainWindowInputArea)MyWindow.FindName("InputArea")).RefreshGeneralArrangementGraph(ProjectController.ActiveModel);
			}

			// Names are matched as plain strings, so a change to any of these properties, from any
			// class raising them here, redraws the added-load graph.
			if (propertyName == "" ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ActiveModel) ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.Name) ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.Color) ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.Width) ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.Thickness) ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.LiveComponenet) ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXLoad>(s => s.SuperDeadComponent) ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXParallelLoad>(s => s.StartDistance) ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXParallelLoad>(s => s.EndDistance) ||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPerpendicularLoad>(s => s.Location)||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.Length)||
				   propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.Location)
			   )
			{
				((MainWindowInputArea)MyWindow.FindName("InputArea")).RefreshAddLoadGraph(ProjectController.ActiveModel);
			}
			// Reinforcement, slab depth and profile properties redraw the cross-section graph.
			if (propertyName == "" ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ActiveModel) ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ReinforcementType) ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SlabDepth) ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ProfileName) ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ProfileThk) ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.MeshLayer) ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.MeshType) ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.StudDiameter) ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.BarAxisDistance) ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.BarDiameter) ||
			    propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.MeshCover)
			   )
			{
				((MainWindowInputArea)MyWindow.FindName("InputArea")).RefreshCrossSectionGraph(ProjectController.ActiveModel);
			}
		}

		private void RefreshValidationResults(string propertyName)
		{
			if (m_SuspendRefreshActions || ProjectController.IsChangingActiveModel()) return;
			// The error list receives the controller's whole ValidationResults each time.
			if (propertyName == "" ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ActiveModel) ||
				propertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ValidationResults)
			   )
			{
				((MainWindowInputArea)MyWindow.FindName("InputArea")).ErrorList.AddModelMsgs(ProjectController.ValidationResults);
			}
		}


		/// <summary>
		/// Returning false refuses the switch. The previous code is restored later at ContextIdle
		/// priority, once the dispatcher has finished higher-priority work, and not inside the
		/// controller's own change.
		/// </summary>
		private bool ConfirmCodeChangeAction()
		{
			var okToChangeCode =
				MessageBox.Show("Switching design codes will modify some input parameters to code-specific values.\nPlease check your input data!\n\nDo you wish to proceed?",
					Application.Current.Resources["MainWinTitle"].ToString(),
					MessageBoxButton.YesNo, MessageBoxImage.Exclamation);
			if (okToChangeCode == MessageBoxResult.No)
			{
				Application.Current.Dispatcher.BeginInvoke(new Action(() => ProjectController.RestorePreviousDesignCode()), System.Windows.Threading.DispatcherPriority.ContextIdle);
				return false;
			}
			return true;
		}

		/// <summary>
		/// Tries three folders in order. First is the newest recent file's folder, if that setting
		/// is on and the folder exists. Next is the configured default folder, if it exists. Last
		/// is a folder under the user's documents, which is not checked.
		/// </summary>
		private string GetFolderLocation()
		{
			string folderPath;
			if (Properties.Settings.Default.UseMostRecentProjectPath &&
				MyWindow.Menu.RecentFileList.RecentFiles.Count > 0)
			{
				folderPath = Path.GetDirectoryName(MyWindow.Menu.RecentFileList.RecentFiles[0]);
				if (Directory.Exists(folderPath))
					return folderPath;
			}
			folderPath = Properties.Settings.Default.DefaultFolderLocation;
			if (Directory.Exists(Properties.Settings.Default.DefaultFolderLocation))
				return folderPath;
			return Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + "\\TORVONIX Project Data";
		}
		#endregion

		#region private events

		/// <summary>
		/// Handles every change the controller reports; the specific branches run first, then the
		/// name goes to both refresh methods, which filter it themselves.
		/// </summary>
		private void Child_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanType) ||
			    e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanLength1) ||
				e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanLength2))
				UpdateTypicalImageSource(1);

			if (e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ProfileName))
			{
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.TypicalSlabImageSource));
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.TypicalProfileImageSource));
			}

			if (e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ProfileThk))
			{
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.TypicalProfileImageSource));
			}

			if (e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanType))
			{
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.Spand1Label));
			}

			if (e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Project))
			{
				// A new or opened project selects the project tab, which hides the output panel.
				IsProjectTabSelected = true;
			}
			if (e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ActiveModel))
			{
				OnPropertyChanged(LorvaraReflectProUtil.GetProName<MainWindowViewModel>(s => s.ActiveModelName));
				// Switching calculation shows that model's report and charts.
				RefreshReport(false);
			    UpdateOutputCharts();
			}

			if (e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.AnalysisStatus))
			{
				// When the analysis is reset, the view returns to the summary tab and empties the
				// active report. A permanent-shuttering result also shows the summary tab. The
				// charts are updated in both cases.
				if (!ProjectController.IsAnalysed)
				{
					IsFullReportTabSelected = false;
					IsOutputSummaryTabSelected = true;
					RefreshReport(true);
				}
				else if ((bool)ProjectController.IsPermanentShuttering)
				{
					IsOutputSummaryTabSelected = true;
				}
				UpdateOutputCharts();
			}


			if (e.PropertyName == LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DesignCode))
			{
				var inputArea = (MainWindowInputArea) MyWindow.FindName("InputArea");
				// A design-code change rebuilds the input grid headers.
				inputArea.RefreshGridHeaders();
			}

			RefreshInputGraphics(e.PropertyName);
			RefreshValidationResults(e.PropertyName);
		}
		#endregion


	}
}
