/*
 * Drives the project controller the way the main window's view model does, and checks what each
 * step leaves behind. It covers a new project, adding, copying and removing calculations, saving
 * and reopening files, the older property-list format, design-code changes, validation messages
 * and analysis. Each test builds its own controller, mostly through NewProject. Files go to
 * uniquely named temporary paths, and each test deletes its file once it has been opened. Saved
 * and reopened projects are compared as serialized XML text through Xml, so any input that fails
 * to round-trip shows up as a text difference.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using TORVONIXDataModel;
using TORVONIXDataResources;
using TORVONIXShared.DataStructure;
using Xunit;
using ZenleRio.IO;
using ZenleRio.UIControllers;
using ZenleRio.Validation;

namespace TORVONIX.Tests
{
    /// <summary> The project controller driven as the main window's view model drives it </summary>
    public class ProjectControllerTests
    {
        /// <summary>
        /// Puts a GUID in the name so tests running side by side do not share a file; the caller
        /// supplies the extension, dot included.
        /// </summary>
        static string TempFile(string extension)
        {
            return Path.Combine(Path.GetTempPath(), "torvonix-" + Guid.NewGuid().ToString("N") + extension);
        }

        /// <summary>
        /// Passes no confirmation callback. When a list is given, a handler records each changed
        /// property name in it. The cast gives the lambda a delegate type so the conditional can
        /// choose between it and null. CreateNewProject then gives the controller its first
        /// calculation.
        /// </summary>
        static LorvaraTORVONIXProjectController NewProject(List<string> raised = null)
        {
            var pc = new LorvaraTORVONIXProjectController(null, raised == null ? null : (PropertyChangedEventHandler)((s, e) => raised.Add(e.PropertyName)));
            pc.CreateNewProject();
            return pc;
        }

        /// <summary>
        /// Tests join these messages into assertion text, so a failing check shows why the active
        /// calculation is invalid.
        /// </summary>
        static LorvaraTORVONIXValidationMessage[] Messages(LorvaraTORVONIXProjectController pc)
        {
            return pc.ValidationResults[pc.ActiveModel].GetMsgs();
        }

        static string Xml(LorvaraTORVONIXProject project)
        {
            XElement root = LorvaraCMDProjectSerializer.Instance.Serialize(project);
            // an unset text is written as <X />, read back as empty text
            foreach (XElement empty in root.Descendants().Where(e => e.IsEmpty).ToList())
                empty.Value = "";
            return root.ToString();
        }

        [Fact]
        public void NewProjectHoldsOneValidDefaultCalculation()
        {
            var pc = NewProject();
            var model = Assert.Single(pc.Models);
            Assert.Same(model, pc.ActiveModel);
            Assert.NotNull(model.GUID);
            bool isValid, isFinished, hasWarnings;
            // A new calculation is valid but not finished, so it cannot yet be analysed.
            Assert.False(pc.CanAnalyseActiveModel(out isValid, out isFinished, out hasWarnings));
            Assert.True(isValid, string.Join("; ", Messages(pc).Select(m => m.Msg)));
            Assert.False(isFinished);
            // Creating the project does not count as a change to its data.
            Assert.False(pc.HasProjectDataChanged);
        }

        [Fact]
        public void SaveThenOpenGivesTheSameInputs()
        {
            var pc = NewProject();
            pc.SpanLength1 = 3.2;
            pc.ApplyAddLoading = true;
            // One load of each kind, so the additional-load lists also pass through the file.
            pc.ParallelLoadCount = 1;
            pc.PerpendicularLoadCount = 1;
            pc.PointLoadCount = 1;
            pc.ActiveModel.ReinforcementData.MeshYield = 460.5;
            pc.ActiveModel.ReinforcementData.FibreType = null; // read back only for fibre calculations
            pc.AddNewModel("Calculation 2");
            // a fibre calculation saved before any dosage was chosen
            pc.Models[1].ReinforcementData.ReinforcementType = LorvaraTORVONIXReinforcementType.Fibre;
            pc.Models[1].ReinforcementData.FibreDosage = null;
            pc.Models[1].ReinforcementData.FibreType = LorvaraTORVONIXResourceManager.LoadFibreTypeData()[1];
            // Every edit above, including adding a calculation, marks the project as changed.
            Assert.True(pc.HasProjectDataChanged);

            string path = TempFile(".cmfx");
            pc.SaveProject(path);
            // Saving clears the changed flag.
            Assert.False(pc.HasProjectDataChanged);
            var opened = new LorvaraTORVONIXProjectController(null, null);
            // opened where the decimal separator is a comma
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            // The file is read while the culture is de-DE, and the original culture is restored
            // even if opening throws.
            try { opened.OpenProject(path, false); }
            finally { Thread.CurrentThread.CurrentCulture = culture; }
            File.Delete(path);

            // The whole serialized projects must match, so decimals such as 3.2 and 460.5 must
            // read back unchanged under a comma separator. A fibre calculation with no dosage must
            // also survive the round trip.
            Assert.Equal(Xml(pc.Project), Xml(opened.Project));
            // The calculation that was active when saving is active again after opening, matched
            // by GUID.
            Assert.Equal(pc.ActiveModel.GUID, opened.ActiveModel.GUID);
            // the Fibre Type box shows the opened fibre type only when it is one of the box's items
            Assert.Contains(opened.Models[1].ReinforcementData.FibreType, LorvaraTORVONIXResourceManager.LoadFibreTypeData());
        }

        [Fact]
        public void RenamedCalculationsAreSavedAsATemplateAndANewProjectFromItHoldsThem()
        {
            var pc = NewProject();
            pc.ActiveModel.Name = "Ground floor";   // as the window's calculation name box sets it
            pc.AddNewModel("Roof");
            string template = TempFile(".cmfx");
            pc.SaveProject(template);
            var fromTemplate = new LorvaraTORVONIXProjectController(null, null);
            fromTemplate.OpenProject(template, false);   // File | New with the template
            File.Delete(template);
            // Names come back in their saved order, including the one set directly on the model.
            Assert.Equal(new[] { "Ground floor", "Roof" }, fromTemplate.Models.Select(m => m.Name));
        }

        [Fact]
        public void CopyAndRemoveCalculation()
        {
            var pc = NewProject();
            pc.SpanLength1 = 4.1;
            var original = pc.ActiveModel;
            // The copy goes after the original. It is named from the original, gets its own GUID
            // and keeps the span of 4.1.
            pc.CopyActiveModel();
            var copy = pc.Models[1];
            Assert.Equal("Copy of Calculation 1", copy.Name);
            Assert.NotEqual(original.GUID, copy.GUID);
            Assert.Equal(4.1, copy.SpanData.SpanLength1);

            // Removing the active calculation makes the remaining copy active and drops the
            // removed one's validation entry.
            pc.RemoveModel(original);
            Assert.Same(copy, pc.ActiveModel);
            Assert.False(pc.ValidationResults.ContainsKey(original));
        }

        [Fact]
        public void RemovingTheActiveCalculationWhileTheListClearsItsSelection()
        {
            var pc = NewProject();
            pc.CopyActiveModel();
            var active = pc.ActiveModel;
            // the list's SelectedItem, bound two-way to ActiveModel, loses its item and writes null
            pc.Models.CollectionChanged += (s, e) => { if (e.OldItems != null) pc.ActiveModel = null; };
            // The handler sets ActiveModel to null during removal, yet RemoveModel must still end
            // with the single remaining calculation active.
            pc.RemoveModel(active);
            Assert.Same(Assert.Single(pc.Models), pc.ActiveModel);
            // Copying afterwards must work from that restored active calculation.
            pc.CopyActiveModel();
        }

        [Fact]
        public void NewCalculationGivenItsInputsThroughTheWindowBindingsAnalyses()
        {
            var pc = NewProject();
            pc.DesignCode = LorvaraTORVONIXDesignCode.Eurocode;
            // as the window adds a calculation and the user opens each section and fills it in
            pc.AddNewModel("Calculation 2");
            pc.ActiveModel = pc.Models[1];
            // Expanding every section mirrors the user opening each one, and the analysis check
            // below depends on it.
            pc.Details_IsExpanded = pc.GA_IsExpanded = pc.Loading_IsExpanded = pc.Profile_IsExpanded = pc.Slab_IsExpanded = true;
            // Single fails unless fibre is among the reinforcement types offered for Eurocode and
            // the calculation's profile grade.
            pc.ReinforcementType = LorvaraTORVONIXResourceManager.Instance.GetApplicableReinforcementTypes(pc.DesignCode, pc.ActiveModel.ProfileData.Grade).Single(t => t == LorvaraTORVONIXReinforcementType.Fibre);
            pc.ActiveModel.ReinforcementData.FibreType = LorvaraTORVONIXResourceManager.LoadFibreTypeData()[0];
            pc.Analysis_IsExpanded = true;
            bool isValid, isFinished, hasWarnings;
            Assert.True(pc.CanAnalyseActiveModel(out isValid, out isFinished, out hasWarnings), string.Join("; ", Messages(pc).Select(m => m.Msg)));
            pc.AnalyseActiveModel();
            Assert.True(pc.IsAnalysed);
        }

        static void WriteOldFormatFile(string path, Dictionary<string, string> values)
        {
            // Builds the names of numbered load slots: for n = 2, suffix "2" and fields {Dead,
            // Width} it gives L1DeadLoad2, L1WidthLoad2, L2DeadLoad2, L2WidthLoad2.
            Func<int, string, string[], string[]> slots = (n, suffix, fields) =>
                Enumerable.Range(1, n).SelectMany(i => fields.Select(f => "L" + i + f + "Load" + suffix)).ToArray();
            // Every listed name is written under its category element. There are 5 parallel slots,
            // 10 perpendicular slots and 5 point slots.
            var layout = new Dictionary<string, string[]>
            {
                { "Job", new[] { "ClientName", "ClientCompany", "InpProjectName", "Location", "ProjectReference", "SlabReference", "CalculationBy", "CompanyName", "Comments" } },
                { "GA", new[] { "SpanLength1", "SpanLength2", "DeckSpanType", "SupportWidth", "DeckPropping", "DeckPropWidth" } },
                { "Loading", new[] { "UDLImposedLoad", "UDLCeilingServices", "UDLFinishes", "UDLPartitions", "UDLScreedDepth", "UDLScreedDensity" } },
                { "ParallelLoads", slots(5, "2", new[] { "Color", "Name", "Dead", "Live", "Width", "Thickness", "Start", "End" }) },
                { "PerpendicularLoads", slots(10, "3", new[] { "Color", "Name", "Dead", "Live", "Width", "Thickness", "Location" }) },
                { "PointLoads", slots(5, "4", new[] { "Color", "Name", "Dead", "Live", "Width", "Thickness", "Location", "Length" }) },
                { "Steel", new[] { "ProfileType", "ProfileThickness", "ProfileYield", "PermanentShuttering" } },
                { "Slab", new[] { "ConcreteType", "ConcreteGrade", "SlabDepth", "ModularRatio", "WetDensity", "DryDensity", "ReinforcementType", "MeshType", "MeshCover", "MeshStress", "MeshLayer", "NovomeshDosage", "BarDiameter", "BarYieldStress", "AxisDistance", "StudDiameter", "StudAccount" } },
                { "Analysis", new[] { "DesignMethod", "FireResistPeriod", "Proportion", "LongShearMethod", "ConstrStage", "ConstrStageAbs", "ConstrStageT", "ConstrStageAbsT", "ImposedLoad", "ImposedLoadAbs", "TotalLoad", "TotalLoadAbs", "Vibration", "DeadLoadPSF", "SupDeadLoadPSF", "ImposedLoadPSF", "FireLoadPSF" } },
            };
            var input = new XElement("Input");
            // A name missing from values is written as "0". Each value is percent-escaped with
            // Uri.EscapeDataString.
            foreach (var category in layout)
                input.Add(new XElement(category.Key, category.Value.Select(name => new XElement("Property",
                    new XAttribute("Name", name), new XAttribute("Value", Uri.EscapeDataString(values.ContainsKey(name) ? values[name] : "0"))))));
            // The file has a CMFProject root, FormatVersion 1.9.4 and one Input element holding
            // the categories.
            new XElement("CMFProject", new XElement("FormatVersion", "1.9.4"), input).Save(path);
        }

        [Fact]
        public void OldFormatFileOpensAsOneCalculationThatCanBeSaved()
        {
            string path = TempFile("._sw");
            // Only the values under test are given; everything else is written as 0. Profile type,
            // thickness and yield are taken from the resource defaults, with the type trimmed the
            // way GetTrimmedProfile does it.
            WriteOldFormatFile(path, new Dictionary<string, string>
            {
                { "InpProjectName", "" }, { "SpanLength1", "2.5" }, { "SpanLength2", "2.5" }, { "DeckSpanType", "1" },
                { "ProfileType", LorvaraTORVONIXResHelper.GetTrimmedProfile(LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault("ProfileName")) },
                { "ProfileThickness", LorvaraTORVONIXResourceDefaults.Instance.FindRange("ProfileThk").Default.Value.ToString() },
                { "ProfileYield", LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault("ProfileGrade") },
                { "ConcreteGrade", "C30" }, { "SlabDepth", "130" }, { "ReinforcementType", "1" }, { "MeshType", "A142" },
                { "MeshCover", "30" }, { "MeshStress", "460" }, { "MeshLayer", "1" }, { "FireResistPeriod", "60" },
                { "L1DeadLoad2", "1.5" }, { "L1WidthLoad2", "0.5" }, { "L1EndLoad2", "1" },
                { "L2DeadLoad2", "" },   // an unused slot may hold a blank value
            });
            var pc = new LorvaraTORVONIXProjectController(null, null);
            pc.OpenProject(path, false);
            File.Delete(path);

            var model = Assert.Single(pc.Models);
            // A blank project name opens as a calculation named Unnamed.
            Assert.Equal("Unnamed", model.Name);
            Assert.True(model.ApplyAddLoading);
            // Slot 1 holds values, which turns additional loading on and gives one parallel load.
            // Slot 2 has a blank dead load and zeros elsewhere, and adds none.
            Assert.Single(model.AdditionalParallelLoads);
            // the old format stores no construction load: BS5950 over a 2.5 m span gives 4.5 / 2.5
            Assert.Equal(1.8, model.UDLLoadingData.ConstLoad);

            string saved = TempFile(".cmfx");
            // The old file is then saved in the current format.
            pc.SaveProject(saved);
            var reopened = new LorvaraTORVONIXProjectController(null, null);
            reopened.OpenProject(saved, false);
            File.Delete(saved);
            // The GUID given when the old file was opened is kept through saving and reopening.
            Assert.Equal(model.GUID, reopened.ActiveModel.GUID);
            // The reopened project takes its name from the saved file's name.
            Assert.Equal(Path.GetFileNameWithoutExtension(saved), reopened.Project.Name);
        }

        [Fact]
        public void FormatVersionPicksTheReader()
        {
            // a "2.0" file stores no construction load: BS5950 derives max(1.5, 4.5 / 2.0 m)
            var pc = NewProject();
            pc.EqualSpans = true;
            pc.SpanLength1 = 2.0;
            string path = TempFile(".cmfx");
            pc.SaveProject(path);
            XElement root = XElement.Load(path);
            // With version 2.0 and every ConstLoad element removed, the opener must derive the
            // construction load itself.
            root.Element("FormatVersion").Value = "2.0";
            root.Descendants("ConstLoad").Remove();
            root.Save(path);
            var opened = NewProject();
            opened.OpenProject(path, false);
            // 4.5 / 2.0 = 2.25, which exceeds 1.5, so 2.25.
            Assert.Equal(2.25, opened.ActiveModel.UDLLoadingData.ConstLoad);
            // a copy keeps an edited construction load although the last load was "2.0"
            opened.ActiveModel.UDLLoadingData.ConstLoad = 3;
            opened.CopyActiveModel();
            // The copy takes the edited value 3 instead of deriving it again.
            Assert.Equal(3, opened.Models[1].UDLLoadingData.ConstLoad);

            // A file carrying format version 3.1 is refused, and the exception message names the
            // file's VERSION and BuildNo values.
            new XElement("TORVONIXProject", new XElement("VERSION", "9.1"), new XElement("BuildNo", "901"), new XElement("FormatVersion", "3.1")).Save(path);
            var e = Assert.Throws<LorvaraTORVONIXVersionException>(() => opened.OpenProject(path, false));
            File.Delete(path);
            Assert.Contains("9.1", e.Message);
            Assert.Contains("901", e.Message);
        }

        [Fact]
        public void GatedGradeIsReportedAndOpensWithTheDefaultGrade()
        {
            var pc = NewProject();
            string path = TempFile(".cmfx");
            pc.SaveProject(path);
            XElement root = XElement.Load(path);
            // Writes grade 450 into the first calculation's profile data.
            root.Element("Model").Element("ProfileData").Element("Grade").Value = "450";
            root.Save(path);

            var opener = NewProject();
            Assert.True(opener.HasUnsupportedProfileGrades(path));
            // With the flag set to true, the calculation opens with the default profile grade
            // instead of 450.
            opener.OpenProject(path, true);
            File.Delete(path);
            Assert.Equal(LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault("ProfileGrade"), opener.ActiveModel.ProfileData.Grade);
        }

        [Fact]
        public void DesignCodeChangeAsksThenResetsCodeSpecificInputs()
        {
            bool answer = false;
            int asked = 0;
            var raised = new List<string>();
            // The callback counts how often it is asked and returns answer, so the test can
            // decline and then accept.
            var pc = new LorvaraTORVONIXProjectController(() => { asked++; return answer; }, (s, e) => raised.Add(e.PropertyName));
            pc.CreateNewProject();
            var model = pc.ActiveModel;

            pc.DesignCode = LorvaraTORVONIXDesignCode.Eurocode;
            // Declined: the callback is asked once and the model keeps BS5950.
            Assert.Equal(1, asked);
            Assert.Same(LorvaraTORVONIXDesignCode.BS5950, model.DesignCode);

            answer = true;
            raised.Clear();
            // Accepted: the project and the model both switch, and Eurocode defaults replace the
            // dead-load factor, the concrete grade and the mesh yield.
            pc.DesignCode = LorvaraTORVONIXDesignCode.Eurocode;
            Assert.Same(LorvaraTORVONIXDesignCode.Eurocode, pc.Project.DesignCode);
            Assert.Same(LorvaraTORVONIXDesignCode.Eurocode, model.DesignCode);
            Assert.Equal(LorvaraTORVONIXResourceDefaults.Instance.FindRange("Eurocode_Psf_Dead").Default.Value, model.DesignSettings.Psf_Dead);
            Assert.Equal(LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault("Eurocode_NW_ConcreteGrade"), model.SlabData.ConcreteGrade.Label);
            Assert.Equal(LorvaraTORVONIXResourceDefaults.Instance.FindRange("Eurocode_MeshYield").Default.Value, model.ReinforcementData.MeshYield);
            // The reset model must validate cleanly under its new code.
            Assert.True(pc.ValidationResults[model].IsValid, string.Join("; ", Messages(pc).Select(m => m.Msg)));
            Assert.Contains("DesignCode", raised);
            Assert.Contains("ActiveModel", raised);   // inputs bound to the model's data re-read it
        }

        [Fact]
        public void OutOfRangeInputAndOverlappingLoadsGiveTheirMessages()
        {
            var raised = new List<string>();
            var pc = NewProject(raised);
            // A span of 100 gives an error whose source is General Arrangement.
            pc.SpanLength1 = 100;
            Assert.Contains(Messages(pc), m => m.MsgType == LorvaraTORVONIXValidationMessageType.Error && m.MsgSource == "General Arrangement");

            pc.ApplyAddLoading = true;
            pc.PerpendicularLoadCount = 2;
            var loads = pc.ActiveModel.AdditionalPerpendicularLoads;
            // Both loads are 0.5 wide at 1.0 and 1.2, only 0.2 apart. The message numbers them
            // from 1.
            loads[0].Width = loads[1].Width = 0.5;
            loads[0].Location = 1.0;
            loads[1].Location = 1.2;
            loads[0].SuperDeadComponent = 1;
            // A change on a load's own property reaches the controller's handler under that
            // property's name.
            Assert.Contains("SuperDeadComponent", raised);
            Assert.Contains(Messages(pc), m => m.Msg == "Perpendicular load 1 overlaps with Perpendicular load 2");

            // fibre chosen with a mesh period kept: the BS5950 fibre insulation table stops at 120 minutes
            pc.ActiveModel.DesignSettings.FireResistancePeriod = 180;
            pc.ReinforcementType = LorvaraTORVONIXReinforcementType.Fibre;
            Assert.Contains(Messages(pc), m => m.Msg == "Fire resistance period is greater than the maximum permitted for slabs reinforced by fibre.");
        }

        [Fact]
        public void AnalysingStoresOutputAndStatus()
        {
            var raised = new List<string>();
            var pc = NewProject(raised);
            // the window opens the sections in order; the reinforcement must be chosen once the slab was seen
            pc.Details_IsExpanded = true;
            pc.GA_IsExpanded = true;
            pc.Loading_IsExpanded = true;
            pc.Profile_IsExpanded = true;
            pc.Slab_IsExpanded = true;
            // With the slab section seen but no reinforcement chosen, the calculation is not yet
            // valid.
            Assert.False(pc.ValidationResults[pc.ActiveModel].IsValid);
            pc.ReinforcementType = LorvaraTORVONIXReinforcementType.Mesh;
            pc.Analysis_IsExpanded = true;
            bool isValid, isFinished, hasWarnings;
            Assert.True(pc.CanAnalyseActiveModel(out isValid, out isFinished, out hasWarnings), string.Join("; ", Messages(pc).Select(m => m.Msg)));

            pc.AnalyseActiveModel();
            Assert.True(pc.IsAnalysed);
            // The construction stage has at least one applicable unity factor above zero.
            Assert.Contains(pc.Output.ConstructionStage.UnityFactors, uf => uf.IsApplicable && uf.Value > 0);
            // The status follows the output's pass flag and raises AnalysisStatus.
            Assert.Equal(pc.Output.Passed ? LorvaraTORVONIXAnalysisStatus.Passed : LorvaraTORVONIXAnalysisStatus.Failed, pc.AnalysisStatus);
            Assert.Contains("AnalysisStatus", raised);

            pc.SpanLength1 = pc.SpanLength1 + 0.5;
            // Changing an input discards the analysis and resets the status.
            Assert.False(pc.IsAnalysed);
            Assert.Equal(LorvaraTORVONIXAnalysisStatus.NotAnalysed, pc.AnalysisStatus);

            pc.AddNewModel("Calculation 2");
            // The added calculation is unfinished, so the whole set cannot be analysed.
            // AnalyseAllModels still analyses the first one and leaves the second.
            Assert.False(pc.CanAnalyseAllModel(out isValid, out isFinished, out hasWarnings));
            Assert.False(isFinished);
            pc.AnalyseAllModels();
            Assert.True(pc.Models[0].IsAnalysed());
            Assert.False(pc.Models[1].IsAnalysed());
        }
    }
}
