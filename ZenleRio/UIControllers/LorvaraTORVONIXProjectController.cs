/*
 * Keeps one project and one active model for the window, and sends every input edit through a
 * property setter. Each setter writes the value into the active model, drops the model's stale
 * analysis, validates the model again and raises change notifications. Validation results are
 * cached per model: ValidateAll rebuilds the cache when the project or design code changes, and
 * Validate replaces one entry at a time. Unsaved changes are found by comparing a serialized
 * snapshot, taken at new, open and save, with a fresh serialization that leaves out window state.
 * The load collections of the active model are observed, and their handlers move to whichever
 * model becomes active.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using TORVONIXAnalysisOutput;
using TORVONIXDataModel;
using TORVONIXDataResources;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using ZenleRio.IO;
using ZenleRio.Validation;

namespace ZenleRio.UIControllers
{
    /// <summary>
    /// Holds the open project and its active model for the main window: creates, opens and saves
    /// projects, adds, copies and removes models, passes input edits to the active model,
    /// validates and analyses. Every input proxy raises its own name.
    /// </summary>
    public class LorvaraTORVONIXProjectController : LorvaraTORVONIXNotifyPropertyObserver
    {
        #region Fields

        /// <summary> Names raised while the active model changes, so bound inputs re-read it </summary>
        private static readonly string[] ModelPropertyNames =
        {
            LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanType), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanLength1), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanLength2), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.EqualSpans), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SupportWidth),
            LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DeckPropWidth), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DeckProppingNumber), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SlabContinuity), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SlabDepth),
            LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ProfileName), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ProfileThk), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.IsPermanentShuttering), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ReinforcementType),
            LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.MeshType), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.MeshLayer), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.MeshCover), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.StudDiameter), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.BarAxisDistance),
            LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.BarDiameter), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ApplyAddLoading), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ParallelLoadCount), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.PerpendicularLoadCount),
            LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.PointLoadCount), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Details_IsExpanded), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.GA_IsEnabled), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.GA_IsExpanded),
            LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Loading_IsEnabled), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Loading_IsExpanded), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Profile_IsEnabled), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Profile_IsExpanded),
            LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Slab_IsEnabled), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Slab_IsExpanded), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Analysis_IsEnabled), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Analysis_IsExpanded),
            LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.IsAnalysed), LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Output)
        };

        /// <summary>
        /// Asked by the DesignCode setter before anything is changed; when null, the change goes
        /// ahead without asking.
        /// </summary>
        private readonly Func<bool> m_ConfirmCodeChange;
        /// <summary>
        /// Kept as well as being subscribed to PropertyChanged, so that SetLoadCount and
        /// Load_PropertyChanged can call it directly, the latter with a load rather than this
        /// controller as sender.
        /// </summary>
        private readonly PropertyChangedEventHandler m_ChildPropertyChanged;
        /// <summary>
        /// Null until a project is created, opened or assigned; AddNewModel, CopyActiveModel,
        /// RemoveModel, SaveProject and the analyse methods expect it to be set.
        /// </summary>
        private LorvaraTORVONIXProject m_Project;
        /// <summary>
        /// The model that every input proxy reads and writes; it is assigned only in the
        /// ActiveModel setter, so load handlers always follow it.
        /// </summary>
        private LorvaraTORVONIXModelData m_ActiveModel;
        private bool m_IsChangingActiveModel;
        /// <summary>
        /// Snapshot from ProjectData taken when a project is assigned and after each save; it is
        /// null while there is no project.
        /// </summary>
        private string m_SavedData;
        /// <summary>
        /// Filled by ValidateAll, updated one entry at a time by Validate, and trimmed by
        /// RemoveModel; callers read it through ValidationResults.
        /// </summary>
        private readonly Dictionary<LorvaraTORVONIXModelData, LorvaraTORVONIXValidationResults> m_ValidationResults =
            new Dictionary<LorvaraTORVONIXModelData, LorvaraTORVONIXValidationResults>();

        #endregion

        #region Constructor

        /// <param name="confirmCodeChange">Asked before a design code change; null means yes.</param>
        /// <param name="childPropertyChanged">Receives this controller's notifications and the
        /// edits of the active model's additional loads; may be null.</param>
        public LorvaraTORVONIXProjectController(Func<bool> confirmCodeChange, PropertyChangedEventHandler childPropertyChanged)
        {
            m_ConfirmCodeChange = confirmCodeChange;
            m_ChildPropertyChanged = childPropertyChanged;
            // Once subscribed, the handler receives every OnPropertyChanged of this controller,
            // besides the direct calls from SetLoadCount and Load_PropertyChanged.
            if (childPropertyChanged != null)
                PropertyChanged += childPropertyChanged;
        }

        #endregion

        #region Project

        public LorvaraTORVONIXProject Project
        {
            get { return m_Project; }
            set
            {
                // Assigned first so ValidateAll walks the new models and ProjectData serializes
                // the new project; the snapshot is taken after that, so HasProjectDataChanged
                // starts out false. Assigning null clears the cache and leaves the snapshot null.
                m_Project = value;
                ValidateAll();
                m_SavedData = ProjectData();
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Project));
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Models));
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DesignCode));
            }
        }

        public ObservableCollection<LorvaraTORVONIXModelData> Models
        {
            // Null while there is no project, so a bound list shows nothing.
            get { return m_Project == null ? null : m_Project.Models; }
        }

        public LorvaraTORVONIXModelData ActiveModel
        {
            get { return m_ActiveModel; }
            set
            {
                // The old model is detached before it is replaced. Otherwise an edit to one of its
                // loads would reach Load_PropertyChanged, which drops the analysis of, and
                // validates, the new active model instead. AttachLoads ignores null on either
                // side.
                AttachLoads(m_ActiveModel, false);
                m_ActiveModel = value;
                AttachLoads(m_ActiveModel, true);
                // The GUID is recorded so that OpenProject can reopen the same model after a save.
                if (value != null && m_Project != null)
                    m_Project.EnvironmentSettings.LastActiveModel = value.GUID;

                // The flag is set around the burst of names so that listeners can tell a re-read
                // from a user edit; finally clears it even if a handler throws. No names are
                // raised for a null model, because every proxy getter reads m_ActiveModel without
                // a null check.
                m_IsChangingActiveModel = true;
                try
                {
                    if (value != null)
                        foreach (string name in ModelPropertyNames)
                            OnPropertyChanged(name);
                }
                finally
                {
                    m_IsChangingActiveModel = false;
                }
                // Raised last and outside the flag, so listeners of ActiveModel see inputs that
                // have already been re-read.
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ActiveModel));
            }
        }

        /// <summary> True only while the ActiveModel setter raises the names of the model's inputs </summary>
        public bool IsChangingActiveModel()
        {
            return m_IsChangingActiveModel;
        }

        /// <summary> True after any change of the project's data since the last new, open or save </summary>
        public bool HasProjectDataChanged
        {
            // Compares full text, so an edit that is undone, for example a span changed from 6.0
            // to 7.0 and back to 6.0, produces the same text and reports no change.
            get { return m_Project != null && ProjectData() != m_SavedData; }
        }

        public void CreateNewProject()
        {
            LorvaraTORVONIXProject project = new LorvaraTORVONIXProject();
            project.Name = string.Empty;
            project.CurVersion = LorvaraTORVONIXCurVersion.TORVONIX;
            project.Locale = LorvaraTORVONIXLocale.UK;
            // First throws when no design code applies, and then no project is created.
            project.DesignCode = LorvaraTORVONIXResourceManager.Instance.GetApplicableDesignCodes().First();
            LorvaraTORVONIXModelData model = LorvaraTORVONIXModelFactory.CreateModel("Calculation 1", project.CurVersion, project.Locale, project.DesignCode);
            // Identify runs before Add, so the Index comes from the models already listed; with
            // none, the maximum is the DefaultIfEmpty 0, giving Index "1".
            Identify(project, model);
            project.Models.Add(model);
            // SetProject runs last, so the snapshot and the validation include the first model.
            SetProject(project, model);
        }

        /// <summary>
        /// Opens a project file; a file of a newer format throws LorvaraTORVONIXVersionException.
        /// With resetUnsupportedGrades, a steel grade the installed version does not offer is
        /// replaced by the default grade.
        /// </summary>
        public void OpenProject(string fileName, bool resetUnsupportedGrades)
        {
            // Open may throw, for example with the version exception, before anything here
            // changes, so the current project stays open.
            LorvaraTORVONIXProject project = new LorvaraTORVONIXFileManager().Open(fileName);
            foreach (LorvaraTORVONIXModelData model in project.Models)
            {
                // Old format files store no GUID and no construction load.
                if (model.GUID == null)
                    LorvaraTORVONIXModelFactory.ResetMinConstLoad(model);
                // This has to run after the GUID check above, because Identify fills in the GUID
                // that the check reads.
                Identify(project, model);
                // The grade is replaced before the thickness is reset, because the offered
                // thicknesses depend on the grade.
                if (resetUnsupportedGrades && !IsSupportedGrade(model))
                {
                    model.ProfileData.Grade = LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault("ProfileGrade");
                    ResetProfileThk(model);
                }
            }
            // Falls back to the first model when the saved GUID matches none; a file with no
            // models gives a null active model.
            LorvaraTORVONIXModelData active = project.Models.FirstOrDefault(m => m.GUID == project.EnvironmentSettings.LastActiveModel) ?? project.Models.FirstOrDefault();
            SetProject(project, active);
        }

        public void SaveProject(string fileName)
        {
            // A blank name takes the file name without its extension, so a file named Deck.ext
            // names the project Deck.
            if (string.IsNullOrWhiteSpace(m_Project.Name))
                m_Project.Name = Path.GetFileNameWithoutExtension(fileName);
            // Models added without a GUID or an Index get one before writing.
            foreach (LorvaraTORVONIXModelData model in m_Project.Models)
                Identify(m_Project, model);
            if (m_ActiveModel != null)
                m_Project.EnvironmentSettings.LastActiveModel = m_ActiveModel.GUID;
            // If Save throws, the snapshot below is not refreshed, so the project still counts as
            // changed.
            new LorvaraTORVONIXFileManager().Save(m_Project, fileName);
            m_SavedData = ProjectData();
        }

        /// <summary> True when a model of the file uses a steel grade the installed version does not offer </summary>
        public bool HasUnsupportedProfileGrades(string fileName)
        {
            // Reads the file into a separate project, so the open project is not touched; a file
            // of a newer format throws as it does in OpenProject.
            LorvaraTORVONIXProject project = new LorvaraTORVONIXFileManager().Open(fileName);
            return project.Models.Any(m => !IsSupportedGrade(m));
        }

        #endregion

        #region Models

        public void AddNewModel(string name)
        {
            // The new model takes the project's version, locale and design code. It is not made
            // active, and no ValidationResults notification is raised here.
            LorvaraTORVONIXModelData model = LorvaraTORVONIXModelFactory.CreateModel(name, m_Project.CurVersion, m_Project.Locale, m_Project.DesignCode);
            Identify(m_Project, model);
            m_Project.Models.Add(model);
            Validate(model);
        }

        public void CopyActiveModel()
        {
            LorvaraTORVONIXModelData source = m_ActiveModel;
            // A serialize and deserialize round trip builds the copy from the source's saved form.
            LorvaraTORVONIXModelData copy = LorvaraCMDProjectSerializer.Instance.Deserialize(LorvaraCMDProjectSerializer.Instance.Serialize(source));
            // The model-level reader re-derives the construction load after a "2.0" project load.
            copy.UDLLoadingData.ConstLoad = source.UDLLoadingData.ConstLoad;
            // Cleared so that Identify gives the copy its own GUID and Index. A shared GUID would
            // make the lookup of the last active model in OpenProject find the first of the two.
            copy.GUID = null;
            copy.Index = null;
            Identify(m_Project, copy);
            // A copy starts without results, even when the source was analysed.
            copy.AnalysisOutput = null;
            copy.AnalysisStatus = LorvaraTORVONIXAnalysisStatus.NotAnalysed;
            string name = "Copy of " + source.Name;
            // Existing names are trimmed and lowered, and the candidate is only lowered. For a
            // source named Slab A, when "Copy of Slab A" is taken, the loop tries "Copy of Slab A
            // (2)", then (3), until one is free.
            for (int i = 2; m_Project.Models.Any(m => m.Name.Trim().ToLower() == name.ToLower()); i++)
                name = "Copy of " + source.Name + " (" + i + ")";
            copy.Name = name;
            m_Project.Models.Add(copy);
            Validate(copy);
        }

        public void RemoveModel(LorvaraTORVONIXModelData model)
        {
            // A list bound to ActiveModel may clear it while the model is removed.
            bool wasActive = model == m_ActiveModel;
            // The position is read before removal, so the model that moves into it becomes active.
            // With three models, removing the last, at index 2, leaves a count of 2, and
            // Math.Min(2, 1) picks index 1.
            int index = m_Project.Models.IndexOf(model);
            m_Project.Models.Remove(model);
            // The cached result of the removed model is dropped, so the dictionary holds only
            // listed models.
            m_ValidationResults.Remove(model);
            if (wasActive)
                ActiveModel = m_Project.Models.Count == 0 ? null : m_Project.Models[Math.Min(index, m_Project.Models.Count - 1)];
            OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ValidationResults));
        }

        #endregion

        #region Validation and analysis

        /// <summary>
        /// Returns the live dictionary, so later validations show up in what callers already hold.
        /// </summary>
        public Dictionary<LorvaraTORVONIXModelData, LorvaraTORVONIXValidationResults> ValidationResults
        {
            get { return m_ValidationResults; }
        }

        /// <param name="isValid">True when the active model has no error message.</param>
        /// <param name="isFinished">True when every input page of the active model was visited.</param>
        /// <param name="hasWarnings">True when the active model has warning messages.</param>
        public bool CanAnalyseActiveModel(out bool isValid, out bool isFinished, out bool hasWarnings)
        {
            // Validates again rather than reading the cache, so the answer reflects the latest
            // edits; an active model must be set.
            LorvaraTORVONIXValidationResults results = Validate(m_ActiveModel);
            isValid = results.IsValid;
            isFinished = m_ActiveModel.EnvironmentSettings.IsVisited;
            hasWarnings = results.HasWarning;
            return isValid && isFinished;
        }

        /// <param name="isValid">True when no model has an error message.</param>
        /// <param name="isFinished">True when every model had all its input pages visited.</param>
        /// <param name="hasWarnings">True when any model has warning messages.</param>
        public bool CanAnalyseAllModel(out bool isValid, out bool isFinished, out bool hasWarnings)
        {
            // ValidateAll gives every model an entry, so the indexer reads below find one for each
            // model.
            ValidateAll();
            isValid = m_Project.Models.All(m => m_ValidationResults[m].IsValid);
            isFinished = m_Project.Models.All(m => m.EnvironmentSettings.IsVisited);
            hasWarnings = m_Project.Models.Any(m => m_ValidationResults[m].HasWarning);
            return isValid && isFinished;
        }

        public void AnalyseActiveModel()
        {
            Analyse(m_ActiveModel);
            OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.AnalysisStatus));
        }

        /// <summary> Analyses every model that is valid and whose input pages were all visited </summary>
        public void AnalyseAllModels()
        {
            // The && skips validation for unvisited models. Models that are skipped or invalid
            // keep their previous status and output.
            foreach (LorvaraTORVONIXModelData model in m_Project.Models)
            {
                if (model.EnvironmentSettings.IsVisited && Validate(model).IsValid)
                    Analyse(model);
            }
            // Per-model results changed during the loop, so both the cache and the status are
            // announced once at the end.
            OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ValidationResults));
            OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.AnalysisStatus));
        }

        public bool IsAnalysed
        {
            // False with no active model; AnalysisStatus and Output below need one.
            get { return m_ActiveModel != null && m_ActiveModel.IsAnalysed(); }
        }

        public LorvaraTORVONIXAnalysisStatus AnalysisStatus
        {
            get { return m_ActiveModel.AnalysisStatus; }
        }

        public LorvaraCMFGDAOutput Output
        {
            // The as cast gives null when there is no output or it is of another type.
            get { return m_ActiveModel.AnalysisOutput as LorvaraCMFGDAOutput; }
        }

        #endregion

        #region Design code

        public LorvaraTORVONIXDesignCode DesignCode
        {
            get { return m_Project == null ? null : m_Project.DesignCode; }
            set
            {
                // A null value, the same code, or no project changes nothing and raises nothing.
                if (m_Project == null || value is null || value == m_Project.DesignCode) return;
                // A refusal leaves every input as it is; the caller restores the selector.
                if (m_ConfirmCodeChange != null && !m_ConfirmCodeChange()) return;

                // Each model takes the new code, gets its code-dependent defaults and loses its
                // analysis, since results under the old code no longer match its inputs.
                m_Project.DesignCode = value;
                foreach (LorvaraTORVONIXModelData model in m_Project.Models)
                {
                    model.DesignCode = value;
                    ResetCodeSpecificInputs(model);
                    ClearAnalysis(model);
                }
                ValidateAll();
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DesignCode));
                // Inputs bound to the model's data re-read it, as after switching calculations.
                if (m_ActiveModel != null)
                    ActiveModel = m_ActiveModel;
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.AnalysisStatus));
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ValidationResults));
            }
        }

        /// <summary> Re-announces the unchanged design code so a selector moved by the user goes back </summary>
        public void RestorePreviousDesignCode()
        {
            // Nothing changes; raising the name makes a bound selector read DesignCode again and
            // show the code that was kept.
            OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DesignCode));
        }

        #endregion

        #region Input proxies of the active model

        public LorvaraTORVONIXSpanType SpanType
        {
            get { return m_ActiveModel.SpanData.SpanType; }
            set
            {
                // A null from a cleared selector is ignored; ResetMinConstLoad runs after the span
                // change and before InputChanged validates.
                if (value is null || m_ActiveModel.SpanData.SpanType == value) return;
                m_ActiveModel.SpanData.SpanType = value;
                LorvaraTORVONIXModelFactory.ResetMinConstLoad(m_ActiveModel);
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanType));
            }
        }

        public double SpanLength1
        {
            get { return m_ActiveModel.SpanData.SpanLength1; }
            set
            {
                // Exact equality, so the same value written back by a binding does nothing.
                if (m_ActiveModel.SpanData.SpanLength1 == value) return;
                m_ActiveModel.SpanData.SpanLength1 = value;
                // With equal spans, span 2 is written into the model directly rather than through
                // its setter, so there is only one reset and one validation. Setting 5.4 gives
                // both spans 5.4 and raises SpanLength2 before SpanLength1.
                if (m_ActiveModel.SpanData.EqualSpans)
                {
                    m_ActiveModel.SpanData.SpanLength2 = value;
                    OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanLength2));
                }
                LorvaraTORVONIXModelFactory.ResetMinConstLoad(m_ActiveModel);
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanLength1));
            }
        }

        public double SpanLength2
        {
            get { return m_ActiveModel.SpanData.SpanLength2; }
            set
            {
                if (m_ActiveModel.SpanData.SpanLength2 == value) return;
                m_ActiveModel.SpanData.SpanLength2 = value;
                LorvaraTORVONIXModelFactory.ResetMinConstLoad(m_ActiveModel);
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SpanLength2));
            }
        }

        /// <summary> While set, the second span follows the first </summary>
        public bool EqualSpans
        {
            get { return m_ActiveModel.SpanData.EqualSpans; }
            set
            {
                if (m_ActiveModel.SpanData.EqualSpans == value) return;
                m_ActiveModel.SpanData.EqualSpans = value;
                // Switching on copies span 1 through the SpanLength2 setter, which resets and
                // validates on its own; spans of 5.0 and 6.0 both become 5.0. When they are
                // already equal, that setter returns at once. Switching off leaves both lengths as
                // they are.
                if (value)
                    SpanLength2 = SpanLength1;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.EqualSpans));
            }
        }

        public double SupportWidth
        {
            get { return m_ActiveModel.SpanData.SupportWidth; }
            set
            {
                if (m_ActiveModel.SpanData.SupportWidth == value) return;
                m_ActiveModel.SpanData.SupportWidth = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SupportWidth));
            }
        }

        public double DeckPropWidth
        {
            get { return m_ActiveModel.SpanData.DeckPropWidth; }
            set
            {
                if (m_ActiveModel.SpanData.DeckPropWidth == value) return;
                m_ActiveModel.SpanData.DeckPropWidth = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DeckPropWidth));
            }
        }

        public LorvaraTORVONIXDeckProppingNumber DeckProppingNumber
        {
            get { return m_ActiveModel.SpanData.DeckProppingNumber; }
            set
            {
                // Null from a cleared selector is ignored rather than written into the model.
                if (value is null || m_ActiveModel.SpanData.DeckProppingNumber == value) return;
                m_ActiveModel.SpanData.DeckProppingNumber = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.DeckProppingNumber));
            }
        }

        public LorvaraTORVONIXSlabContinuity SlabContinuity
        {
            get { return m_ActiveModel.SlabData.Continuity; }
            set
            {
                if (value is null || m_ActiveModel.SlabData.Continuity == value) return;
                m_ActiveModel.SlabData.Continuity = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SlabContinuity));
            }
        }

        public double SlabDepth
        {
            get { return m_ActiveModel.SlabData.Depth; }
            set
            {
                if (m_ActiveModel.SlabData.Depth == value) return;
                m_ActiveModel.SlabData.Depth = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SlabDepth));
            }
        }

        /// <summary> A new profile keeps a grade and a thickness it is offered in and takes its default slab depth </summary>
        public string ProfileName
        {
            get { return m_ActiveModel.ProfileData.Name; }
            set
            {
                // The steps depend on each other in order: offered grades depend on the name,
                // offered thicknesses on the grade, and the default depth on the resulting profile
                // data.
                if (value is null || m_ActiveModel.ProfileData.Name == value) return;
                m_ActiveModel.ProfileData.Name = value;
                if (!IsSupportedGrade(m_ActiveModel))
                    m_ActiveModel.ProfileData.Grade = LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault("ProfileGrade");
                ResetProfileThk(m_ActiveModel);
                m_ActiveModel.SlabData.Depth = LorvaraTORVONIXModelFactory.GetDefaultSlabDepth(m_ActiveModel);
                // Thickness and depth changed without their setters, so their names are raised
                // here before InputChanged validates once.
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ProfileThk));
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SlabDepth));
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ProfileName));
            }
        }

        public double ProfileThk
        {
            get { return m_ActiveModel.ProfileData.Thk; }
            set
            {
                if (m_ActiveModel.ProfileData.Thk == value) return;
                m_ActiveModel.ProfileData.Thk = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ProfileThk));
            }
        }

        public LorvaraTORVONIXPermanentShuttering IsPermanentShuttering
        {
            get { return m_ActiveModel.ProfileData.PermanentShuttering; }
            set
            {
                if (value is null || m_ActiveModel.ProfileData.PermanentShuttering == value) return;
                m_ActiveModel.ProfileData.PermanentShuttering = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.IsPermanentShuttering));
            }
        }

        public LorvaraTORVONIXReinforcementType ReinforcementType
        {
            get { return m_ActiveModel.ReinforcementData.ReinforcementType; }
            set
            {
                if (value is null || m_ActiveModel.ReinforcementData.ReinforcementType == value) return;
                m_ActiveModel.ReinforcementData.ReinforcementType = value;
                // A dosage is filled only when switching to Fibre and none is set; an existing
                // dosage is kept, also when switching away from Fibre.
                if (value == LorvaraTORVONIXReinforcementType.Fibre && m_ActiveModel.ReinforcementData.FibreDosage is null)
                    m_ActiveModel.ReinforcementData.FibreDosage = LorvaraTORVONIXModelFactory.GetDefaultFibreDosage(m_ActiveModel);
                // The slab depth goes back to its default on every reinforcement change, replacing
                // a depth the user entered.
                m_ActiveModel.SlabData.Depth = LorvaraTORVONIXModelFactory.GetDefaultSlabDepth(m_ActiveModel);
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SlabDepth));
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ReinforcementType));
            }
        }

        public LorvaraTORVONIXMeshType MeshType
        {
            get { return m_ActiveModel.ReinforcementData.MeshType; }
            set
            {
                if (value is null || m_ActiveModel.ReinforcementData.MeshType == value) return;
                m_ActiveModel.ReinforcementData.MeshType = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.MeshType));
            }
        }

        public LorvaraTORVONIXMeshLayer MeshLayer
        {
            get { return m_ActiveModel.ReinforcementData.MeshLayer; }
            set
            {
                if (value is null || m_ActiveModel.ReinforcementData.MeshLayer == value) return;
                m_ActiveModel.ReinforcementData.MeshLayer = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.MeshLayer));
            }
        }

        public double MeshCover
        {
            get { return m_ActiveModel.ReinforcementData.MeshCover; }
            set
            {
                if (m_ActiveModel.ReinforcementData.MeshCover == value) return;
                m_ActiveModel.ReinforcementData.MeshCover = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.MeshCover));
            }
        }

        public LorvaraTORVONIXStudDiameter StudDiameter
        {
            get { return m_ActiveModel.StutData.Diameter; }
            set
            {
                if (value is null || m_ActiveModel.StutData.Diameter == value) return;
                m_ActiveModel.StutData.Diameter = value;
                // As with reinforcement, a new stud diameter replaces the slab depth with the
                // default, and its name is raised because it changed without its setter.
                m_ActiveModel.SlabData.Depth = LorvaraTORVONIXModelFactory.GetDefaultSlabDepth(m_ActiveModel);
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.SlabDepth));
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.StudDiameter));
            }
        }

        public double BarAxisDistance
        {
            get { return m_ActiveModel.BarData.AxisDistance; }
            set
            {
                if (m_ActiveModel.BarData.AxisDistance == value) return;
                m_ActiveModel.BarData.AxisDistance = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.BarAxisDistance));
            }
        }

        public LorvaraTORVONIXBarDiameter BarDiameter
        {
            get { return m_ActiveModel.BarData.Diameter; }
            set
            {
                if (value is null || m_ActiveModel.BarData.Diameter == value) return;
                m_ActiveModel.BarData.Diameter = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.BarDiameter));
            }
        }

        public bool ApplyAddLoading
        {
            get { return m_ActiveModel.ApplyAddLoading; }
            set
            {
                if (m_ActiveModel.ApplyAddLoading == value) return;
                m_ActiveModel.ApplyAddLoading = value;
                InputChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ApplyAddLoading));
            }
        }

        /// <summary> Number of parallel loads; a larger number appends loads, a smaller one removes the last </summary>
        public int ParallelLoadCount
        {
            // The counts are the sizes of the model's collections; setting one goes through
            // SetLoadCount.
            get { return m_ActiveModel.AdditionalParallelLoads.Count; }
            set { SetLoadCount(m_ActiveModel.AdditionalParallelLoads, value, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ParallelLoadCount)); }
        }

        public int PerpendicularLoadCount
        {
            get { return m_ActiveModel.AdditionalPerpendicularLoads.Count; }
            set { SetLoadCount(m_ActiveModel.AdditionalPerpendicularLoads, value, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.PerpendicularLoadCount)); }
        }

        public int PointLoadCount
        {
            get { return m_ActiveModel.AdditionalPointLoads.Count; }
            set { SetLoadCount(m_ActiveModel.AdditionalPointLoads, value, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.PointLoadCount)); }
        }

        #endregion

        #region Input sections of the active model

        // Expanding a section enables the next one: Details, GA, Loading, Profile, Slab, Analysis.

        public bool Details_IsExpanded
        {
            get { return m_ActiveModel.EnvironmentSettings.Details_IsExpanded; }
            // Expanding Details enables GA; collapsing it leaves GA enabled.
            set { SetSection(ref m_ActiveModel.EnvironmentSettings.Details_IsExpanded, value, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Details_IsExpanded), ref m_ActiveModel.EnvironmentSettings.GA_IsEnabled, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.GA_IsEnabled)); }
        }

        public bool GA_IsEnabled
        {
            get { return m_ActiveModel.EnvironmentSettings.GA_IsEnabled; }
            // The enabled flags only raise their name; they neither drop the analysis nor
            // validate.
            set { m_ActiveModel.EnvironmentSettings.GA_IsEnabled = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.GA_IsEnabled)); }
        }

        public bool GA_IsExpanded
        {
            get { return m_ActiveModel.EnvironmentSettings.GA_IsExpanded; }
            set { SetSection(ref m_ActiveModel.EnvironmentSettings.GA_IsExpanded, value, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.GA_IsExpanded), ref m_ActiveModel.EnvironmentSettings.Loading_IsEnabled, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Loading_IsEnabled)); }
        }

        public bool Loading_IsEnabled
        {
            get { return m_ActiveModel.EnvironmentSettings.Loading_IsEnabled; }
            set { m_ActiveModel.EnvironmentSettings.Loading_IsEnabled = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Loading_IsEnabled)); }
        }

        public bool Loading_IsExpanded
        {
            get { return m_ActiveModel.EnvironmentSettings.Loading_IsExpanded; }
            set { SetSection(ref m_ActiveModel.EnvironmentSettings.Loading_IsExpanded, value, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Loading_IsExpanded), ref m_ActiveModel.EnvironmentSettings.Profile_IsEnabled, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Profile_IsEnabled)); }
        }

        public bool Profile_IsEnabled
        {
            get { return m_ActiveModel.EnvironmentSettings.Profile_IsEnabled; }
            set { m_ActiveModel.EnvironmentSettings.Profile_IsEnabled = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Profile_IsEnabled)); }
        }

        public bool Profile_IsExpanded
        {
            get { return m_ActiveModel.EnvironmentSettings.Profile_IsExpanded; }
            set { SetSection(ref m_ActiveModel.EnvironmentSettings.Profile_IsExpanded, value, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Profile_IsExpanded), ref m_ActiveModel.EnvironmentSettings.Slab_IsEnabled, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Slab_IsEnabled)); }
        }

        public bool Slab_IsEnabled
        {
            get { return m_ActiveModel.EnvironmentSettings.Slab_IsEnabled; }
            set { m_ActiveModel.EnvironmentSettings.Slab_IsEnabled = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Slab_IsEnabled)); }
        }

        /// <summary> Opening the slab section marks it visited, which turns on the reinforcement checks </summary>
        public bool Slab_IsExpanded
        {
            get { return m_ActiveModel.EnvironmentSettings.Slab_IsExpanded; }
            set
            {
                // The section and the next one's enabled flag are handled first. The first opening
                // then marks the slab visited and validates at once, so the new checks show.
                // Collapsing it does not clear the visited flag.
                SetSection(ref m_ActiveModel.EnvironmentSettings.Slab_IsExpanded, value, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Slab_IsExpanded), ref m_ActiveModel.EnvironmentSettings.Analysis_IsEnabled, LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Analysis_IsEnabled));
                if (value && !m_ActiveModel.EnvironmentSettings.Slab_IsVisited)
                {
                    m_ActiveModel.EnvironmentSettings.Slab_IsVisited = true;
                    Validate(m_ActiveModel);
                    OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ValidationResults));
                }
            }
        }

        public bool Analysis_IsEnabled
        {
            get { return m_ActiveModel.EnvironmentSettings.Analysis_IsEnabled; }
            set { m_ActiveModel.EnvironmentSettings.Analysis_IsEnabled = value; OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Analysis_IsEnabled)); }
        }

        /// <summary> The analysis section is the last page, so opening it completes the visit </summary>
        public bool Analysis_IsExpanded
        {
            get { return m_ActiveModel.EnvironmentSettings.Analysis_IsExpanded; }
            set
            {
                // IsVisited stays true after the section is collapsed, and nothing here resets it.
                m_ActiveModel.EnvironmentSettings.Analysis_IsExpanded = value;
                if (value)
                    m_ActiveModel.EnvironmentSettings.IsVisited = true;
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.Analysis_IsExpanded));
            }
        }

        #endregion

        #region Private methods

        private void SetProject(LorvaraTORVONIXProject project, LorvaraTORVONIXModelData activeModel)
        {
            // Project must come before ActiveModel, so that validation and the snapshot exist when
            // the active model's inputs are re-read.
            Project = project;
            ActiveModel = activeModel;
            OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ValidationResults));
        }

        /// <summary> The saved data of the project, less the window state, for change tracking </summary>
        private string ProjectData()
        {
            // Null with no project, which matches the snapshot then, so HasProjectDataChanged
            // stays false.
            if (m_Project == null) return null;
            XElement root = LorvaraCMDProjectSerializer.Instance.Serialize(m_Project);
            // Differences under these elements, including the per-model EnvironmentSettings found
            // at any depth, don't count as a change, so opening sections alone doesn't mark the
            // project changed.
            root.Elements("PassedModels").Remove();
            root.Elements("FailedModels").Remove();
            root.Elements("ProjectEnvironmentSetting").Remove();
            root.Descendants("EnvironmentSettings").Remove();
            return root.ToString();
        }

        /// <summary> Gives a model without them a unique GUID and the next free Index, which saving needs </summary>
        private static void Identify(LorvaraTORVONIXProject project, LorvaraTORVONIXModelData model)
        {
            // Only empty values are filled, so the GUID and Index of an existing model are kept.
            if (string.IsNullOrEmpty(model.GUID))
                model.GUID = Guid.NewGuid().ToString();
            if (string.IsNullOrEmpty(model.Index))
            {
                int index;
                // Indexes that are not numeric count as 0. With Indexes "1", "3" and "x", the
                // maximum is 3 and the model gets "4". A model already in the list, whose Index is
                // still empty, also counts as 0.
                model.Index = (project.Models.Select(m => int.TryParse(m.Index, out index) ? index : 0).DefaultIfEmpty(0).Max() + 1).ToString();
            }
        }

        private static bool IsSupportedGrade(LorvaraTORVONIXModelData model)
        {
            // A grade counts as supported only if it appears in the list of grades offered for the
            // model's design code and profile name.
            return LorvaraTORVONIXResourceManager.Instance.GetApplicableeProfileGrades(model.DesignCode, model.ProfileData.Name).Contains(model.ProfileData.Grade);
        }

        /// <summary> Keeps the thickness when the profile is offered in it, else takes the default or the first offered </summary>
        private static void ResetProfileThk(LorvaraTORVONIXModelData model)
        {
            double[] thks = LorvaraTORVONIXResourceManager.Instance.GetApplicableeProfileThks(model.DesignCode, model.ProfileData.Name, model.ProfileData.Grade);
            // An empty list keeps the current thickness.
            if (thks.Length == 0 || thks.Contains(model.ProfileData.Thk)) return;
            double thk = LorvaraTORVONIXModelFactory.GetDefaultProfileThk(model);
            // With thicknesses {1.0, 1.2} and a current value of 0.9, a default of 1.2 is taken; a
            // default of 0.8 is not offered, so the first, 1.0, is taken.
            model.ProfileData.Thk = thks.Contains(thk) ? thk : thks[0];
        }

        /// <summary> Sets the inputs whose defaults depend on the design code </summary>
        private static void ResetCodeSpecificInputs(LorvaraTORVONIXModelData model)
        {
            // The prefix selects the code's own default keys below; a range without a default
            // makes .Value throw.
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode);
            LorvaraTORVONIXModelFactory.RevisePartialFactor(model);
            LorvaraTORVONIXModelFactory.ResetFireDesignMethod(model);
            LorvaraTORVONIXModelFactory.ResetShearMethod(model);
            LorvaraTORVONIXModelFactory.ResetConDetails(model);
            model.ReinforcementData.MeshYield = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + "MeshYield").Default.Value;
            model.BarData.Diameter = LorvaraTORVONIXModelFactory.GetDefaultBarDia(model);
            model.BarData.Yield = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + "BarYield").Default.Value;
            model.SlabData.Continuity = (LorvaraTORVONIXSlabContinuity)LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + "Continuity").Default.Value;
            // The period is checked after the fire method has been reset, because the offered
            // periods depend on it; a period that is still offered is kept.
            if (!LorvaraTORVONIXResourceManager.Instance.GetApplicableireResistancePeriods(model.DesignCode, model.DesignSettings.FireDesignMethod, model.ReinforcementData.ReinforcementType).Contains(model.DesignSettings.FireResistancePeriod))
                model.DesignSettings.FireResistancePeriod = LorvaraTORVONIXModelFactory.GetDefaultFireResistancePeriod(model);
            // Runs last, once every other input has its new value.
            LorvaraTORVONIXModelFactory.ResetMinConstLoad(model);
        }

        private LorvaraTORVONIXValidationResults Validate(LorvaraTORVONIXModelData model)
        {
            // Replaces any earlier entry for the model but raises nothing; callers raise
            // ValidationResults themselves.
            LorvaraTORVONIXValidationResults results = LorvaraTORVONIXModelValidator.Instance.Validate(model);
            m_ValidationResults[model] = results;
            return results;
        }

        private void ValidateAll()
        {
            // Cleared first so that results of models no longer in the project don't remain.
            m_ValidationResults.Clear();
            if (m_Project == null) return;
            foreach (LorvaraTORVONIXModelData model in m_Project.Models)
                Validate(model);
        }

        private void Analyse(LorvaraTORVONIXModelData model)
        {
            LorvaraCMFGDAOutput output = new LorvaraCMFGDAController().Analyse(model);
            model.AnalysisOutput = output;
            // The output's Passed flag chooses between the two statuses; its output stays on the
            // model for Output to read.
            model.AnalysisStatus = output.Passed ? LorvaraTORVONIXAnalysisStatus.Passed : LorvaraTORVONIXAnalysisStatus.Failed;
        }

        /// <summary> Returns true when the model held an analysis, which is now dropped </summary>
        private static bool ClearAnalysis(LorvaraTORVONIXModelData model)
        {
            // Nothing to drop returns false, which lets ActiveModelChanged skip the AnalysisStatus
            // notification.
            if (model.AnalysisOutput == null && model.AnalysisStatus == LorvaraTORVONIXAnalysisStatus.NotAnalysed)
                return false;
            model.AnalysisOutput = null;
            model.AnalysisStatus = LorvaraTORVONIXAnalysisStatus.NotAnalysed;
            return true;
        }

        /// <summary> After an input of the active model changed: announce it, drop its analysis and validate it again </summary>
        private void InputChanged(string propertyName)
        {
            // The input's name is raised before the analysis is dropped and the model validated,
            // so bound views re-read the value first.
            OnPropertyChanged(propertyName);
            ActiveModelChanged();
        }

        /// <summary> After an edit of the active model's data: drop its analysis and validate it again; the window calls it for inputs bound to that data </summary>
        public void ActiveModelChanged()
        {
            // AnalysisStatus is raised only when there was a result to drop.
            if (ClearAnalysis(m_ActiveModel))
                OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.AnalysisStatus));
            Validate(m_ActiveModel);
            OnPropertyChanged(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProjectController>(s => s.ValidationResults));
        }

        private void SetSection(ref bool expanded, bool value, string name, ref bool nextEnabled, string nextName)
        {
            expanded = value;
            OnPropertyChanged(name);
            // Only the first expansion enables the next section; collapsing never disables it.
            // Expanding GA sets Loading_IsEnabled once and raises its name once.
            if (value && !nextEnabled)
            {
                nextEnabled = true;
                OnPropertyChanged(nextName);
            }
        }

        private void SetLoadCount<T>(ObservableCollection<T> loads, int count, string name) where T : LorvaraTORVONIXLoad, new()
        {
            // An equal count changes nothing and raises nothing. A negative count empties the
            // list, because the first loop stops at 0.
            if (loads.Count == count) return;
            // Going from 3 loads to 1 removes the third and then the second, so the loads that are
            // kept keep their numbers.
            while (loads.Count > count)
                loads.RemoveAt(loads.Count - 1);
            while (loads.Count < count)
            {
                T load = new T();
                // Numbers are 1-based positions, so going from 1 load to 3 adds loads 2 and 3.
                load.Number = loads.Count + 1;
                load.Name = string.Empty;
                load.Color = "#FF0000";
                // Defaults are found under the load's Type joined to the field name by "_"; Type
                // is read from the fresh instance.
                load.SuperDeadComponent = LoadDefault(load, nameof(LorvaraTORVONIXLoad.SuperDeadComponent));
                load.LiveComponenet = LoadDefault(load, nameof(LorvaraTORVONIXLoad.LiveComponenet));
                load.Width = LoadDefault(load, nameof(LorvaraTORVONIXLoad.Width));
                load.Thickness = LoadDefault(load, nameof(LorvaraTORVONIXLoad.Thickness));
                // Every field is set before Add, so the Load_PropertyChanged handler attached on
                // Add doesn't fire once per field; one InputChanged follows instead.
                loads.Add(load);
            }
            InputChanged(name);
            // The loads changed as a whole: the window redraws everything that shows them.
            if (m_ChildPropertyChanged != null)
                m_ChildPropertyChanged(this, new PropertyChangedEventArgs(string.Empty));
        }

        private static double LoadDefault(LorvaraTORVONIXLoad load, string field)
        {
            // Default is nullable, and a range without one gives 0.
            return LorvaraTORVONIXResourceDefaults.Instance.FindRange(load.Type + "_" + field).Default ?? 0;
        }

        /// <summary> Follows the additional loads of a model, including loads added later </summary>
        private void AttachLoads(LorvaraTORVONIXModelData model, bool attach)
        {
            // A null model has no loads to follow, for example when there is no active model yet.
            if (model == null) return;
            foreach (INotifyCollectionChanged loads in new INotifyCollectionChanged[] { model.AdditionalParallelLoads, model.AdditionalPerpendicularLoads, model.AdditionalPointLoads })
            {
                if (attach)
                    loads.CollectionChanged += Loads_CollectionChanged;
                else
                    loads.CollectionChanged -= Loads_CollectionChanged;
                foreach (LorvaraTORVONIXLoad load in (System.Collections.IEnumerable)loads)
                {
                    // Each load is always unsubscribed first, so attaching twice, as when the
                    // DesignCode setter reassigns the same model, leaves one handler, not two.
                    load.PropertyChanged -= Load_PropertyChanged;
                    if (attach)
                        load.PropertyChanged += Load_PropertyChanged;
                }
            }
        }

        private void Loads_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Removed loads stop reporting and added ones start; this covers loads added by
            // SetLoadCount or by the window.
            if (e.OldItems != null)
                foreach (LorvaraTORVONIXLoad load in e.OldItems)
                    load.PropertyChanged -= Load_PropertyChanged;
            if (e.NewItems != null)
                foreach (LorvaraTORVONIXLoad load in e.NewItems)
                    load.PropertyChanged += Load_PropertyChanged;
        }

        private void Load_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only the active model's loads are attached, so the analysis that is dropped and the
            // model that is validated are the right ones. The event is then passed on with the
            // load as its sender.
            ActiveModelChanged();
            if (m_ChildPropertyChanged != null)
                m_ChildPropertyChanged(sender, e);
        }

        #endregion
    }
}
