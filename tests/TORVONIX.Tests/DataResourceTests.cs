/*
 * Checks the steel-deck data behind the calculations through the shared resource manager singleton
 * and the defaults singleton. It covers the profile lookups in both design codes, the grades and
 * thicknesses that are offered, the fibre curve table for a profile, and how new models are
 * counted in a project's results.
 */
using System;
using System.IO;
using System.Linq;
using TORVONIXDataModel;
using TORVONIXDataResources;
using TORVONIXShared.DataStructure;
using Xunit;

namespace TORVONIX.Tests
{
    public class DataResourceTests
    {
        /// <summary>
        /// Each read returns the same Instance, so every test sees one shared manager.
        /// </summary>
        private static LorvaraTORVONIXResourceManager RM { get { return LorvaraTORVONIXResourceManager.Instance; } }

        [Fact]
        public void DefaultProfileIsFoundInBothCodesWithTheEngineProperties()
        {
            // The profile name, grade and thickness all come from the defaults, so this test
            // follows whatever those defaults name.
            var d = LorvaraTORVONIXResourceDefaults.Instance;
            string name = d.FindStringDefault("ProfileName");
            double thk = d.FindRange("ProfileThk").Default.Value;
            // The same name, grade and thickness are looked up once per design code, so the shared
            // deck_ap checked below compares two separate lookups.
            var bs = RM.FindProfile(name, d.FindStringDefault("ProfileGrade"), thk, LorvaraTORVONIXDesignCode.BS5950);
            var ec = RM.FindProfile(name, d.FindStringDefault("ProfileGrade"), thk, LorvaraTORVONIXDesignCode.Eurocode);

            Assert.Equal("MetFloor® 60", name);
            Assert.Equal(60, bs.deck_h);
            Assert.Equal(thk, bs.deck_tn);
            Assert.True(bs.deck_t < bs.deck_tn && bs.deck_ap > 0 && bs.deck_Ix > 0 && bs.deck_MrP > 0 && bs.deck_Pw > 0 && bs.deck_Mr > 0);
            Assert.Equal(350, bs.deck_FibreDataRefYield);
            Assert.True(ec.deck_TauuRd > 0 && ec.deck_MplRd > ec.deck_MfRd && ec.webcrushUF > 0);
            Assert.Equal(bs.deck_ap, ec.deck_ap);
        }

        [Fact]
        public void GatedGradesAreNotOfferedWithoutAKey()
        {
            // With no key, BS5950 offers only grade 350 for this profile.
            Assert.Equal(new[] { "350" }, RM.GetApplicableeProfileGrades(LorvaraTORVONIXDesignCode.BS5950, "MetFloor® 60"));
            // This overload takes the name first and returns null for a grade that is not offered.
            Assert.Null(RM.FindProfile("MetFloor® 60", "450", 1.2, LorvaraTORVONIXDesignCode.Eurocode));
            // This overload takes the design code first and throws NotSupportedException for a
            // gated grade, where the other overload returns null.
            Assert.Throws<NotSupportedException>(() => RM.FindProfile(LorvaraTORVONIXDesignCode.BS5950, "MetFloor® 80", 1.2, "500"));
            Assert.Equal(new[] { 0.9, 1.0, 1.2 }, RM.GetApplicableeProfileThks(LorvaraTORVONIXDesignCode.BS5950, "MetFloor® 55", "350"));
        }

        [Fact]
        public void FibreTableHoldsAHeaderForTheProfileAndItsCurve()
        {
            var profile = RM.FindProfile("MetFloor® 80", "350", 1.0, LorvaraTORVONIXDesignCode.BS5950);
            string[] lines;
            // The header line checked below carries the same 35 that is passed here.
            using (var reader = new StreamReader(RM.GetFibreStream(profile.ProductName, 35)))
                lines = reader.ReadToEnd().Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);

            // The curve is found by the exact header text, so any change to its fields breaks the
            // lookup.
            int header = Array.FindIndex(lines, l => l == "MetFloor80,150,90,1.0,LW,35,350");
            Assert.True(header >= 0);
            // The fourth field of the header is the thickness, and it must match the profile's
            // deck_tn.
            Assert.Equal((float)profile.deck_tn, Convert.ToSingle(lines[header].Split(',')[3]));
            // Curve rows are the lines after the header that have five comma-separated fields.
            var curve = lines.Skip(header + 1).TakeWhile(l => l.Split(',').Length == 5).Select(l => l.Split(',').Select(float.Parse).ToArray()).ToList();
            // the engine's sign: sagging is negative and holds the deck force; it reads every row but the last
            Assert.True(curve.First()[1] < -curve.Last()[1] && curve.First()[3] > 0 && curve.Last()[3] == 0);
            Assert.True(curve.Zip(curve.Skip(1), (a, b) => a[0] <= b[0]).All(x => x));
            // The last row repeats the one before it.
            Assert.Equal(curve[curve.Count - 2], curve.Last());
            // A value with no table throws ApplicationException rather than returning an empty
            // stream.
            Assert.Throws<ApplicationException>(() => RM.GetFibreStream(profile.ProductName, 40));
        }

        [Fact]
        public void NewModelsCountAsNeitherPassedNorFailed()
        {
            // A new model is neither passed nor failed, so only the model marked Failed is
            // counted.
            var project = new LorvaraTORVONIXProject();
            project.Models.Add(new LorvaraTORVONIXModelData());
            project.Models.Add(new LorvaraTORVONIXModelData { AnalysisStatus = LorvaraTORVONIXAnalysisStatus.Failed });
            Assert.Equal(0, project.PassedModels);
            Assert.Equal(1, project.FailedModels);
        }
    }
}
