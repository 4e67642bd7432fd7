/*
 * Loads one embedded XML defaults file into a process-wide singleton and serves per-field values
 * from it. FindStringDefault returns a text default, and FindRange returns a
 * LorvaraTORVONIXDoubleRange. PreCode and PreSlabDepth build string prefixes from design options.
 * FindRange caches each range on first use, so later edits to that object, such as
 * ResetMinConstLoad's, are seen by every later caller. The helper class normalises profile names
 * and reads their depth from the digits in the name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml.XPath;
using TORVONIXShared;
using TORVONIXShared.DataStructure;

namespace TORVONIXDataResources
{
    public class LorvaraTORVONIXResHelper
    {

        /// <summary>
        /// Removes the registered-trademark sign and every space, so "Deck 60®" becomes "Deck60".
        /// </summary>
        public static string GetTrimmedProfile(string actualName)
        {
            return actualName.Replace("®", "").Replace(" ", "");
        }
        /// <summary>
        /// Uses the first run of digits, parsed as a number, so "X060" gives the fixed label
        /// followed by 60.
        /// </summary>
        public static string GetProfileFromTrimmed(string trimmedName)
        {
            return "MetFloor® " + double.Parse(System.Text.RegularExpressions.Regex.Match(trimmedName, "\\d+").Value);
        }
        /// <summary>
        /// The depth is the first digit run in the name, e.g. "Deck 80 Plus" gives 80.
        /// </summary>
        public static double GetProfileDepth(string actualName)
        {
            return double.Parse(System.Text.RegularExpressions.Regex.Match(actualName, "\\d+").Value);
        }
        /// <summary>
        /// Compares in lower case after trimming, so spaces, letter case and the trademark sign in
        /// the input make no difference.
        /// </summary>
        public static bool IsMetFloor55(string profileName)
        {
            return GetTrimmedProfile(profileName).ToLower() == "MetFloor55".ToLower();
        }
        public static bool IsMetFloor60(string profileName)
        {
            return GetTrimmedProfile(profileName).ToLower() == "MetFloor60".ToLower();
        }
        public static bool IsMetFloor80(string profileName)
        {
            return GetTrimmedProfile(profileName).ToLower() == "MetFloor80".ToLower();
        }
        public static bool IsComFlor60(string profileName)
        {
            return GetTrimmedProfile(profileName).ToLower() == "ComFlor60".ToLower();
        }
    }

    public class LorvaraTORVONIXResourceDefaults
    {

      

        /// <summary>
        /// Created when the type is first used, and the constructor loads the file then, so a
        /// missing resource makes that first access fail.
        /// </summary>
        public static LorvaraTORVONIXResourceDefaults Instance = new LorvaraTORVONIXResourceDefaults();
        private System.Xml.Linq.XElement m_Root;

        
        /// <summary>
        /// "Assembly;component/path" name of the embedded data file.
        /// </summary>
        private string torvonixDefaultsFile = "TORVONIXDataResources;component/Data/TORVONIXDefaults.xml";

        /// <summary>
        /// Ranges built by FindRange, keyed by field name; callers receive these shared objects,
        /// not copies.
        /// </summary>
        private Dictionary<string, LorvaraTORVONIXDoubleRange> m_Ranges =
            new Dictionary<string, LorvaraTORVONIXDoubleRange>();

        private LorvaraTORVONIXResourceDefaults()
        {
            var defaultres = GetResourceStream(torvonixDefaultsFile);
            m_Root = System.Xml.Linq.XElement.Load(defaultres);
        }

        public string PreCode(LorvaraTORVONIXDesignCode designCode)
        {
            // Any design code other than BS5950 gets the Eurocode prefix.
            if (designCode == LorvaraTORVONIXDesignCode.BS5950)
                return "BS5950_";
            return "Eurocode_";
        }

        public string PreCode(LorvaraTORVONIXDesignCode designCode, LorvaraTORVONIXConcreteType conType)
        {
            string pre = (designCode == LorvaraTORVONIXDesignCode.BS5950) ? "BS5950_" : "Eurocode_";
            // Only LWC gives "LW_" and every other type gives "NW_", so BS5950 with LWC yields
            // "BS5950_LW_".
            pre += (conType == LorvaraTORVONIXConcreteType.LWC) ? "LW_" : "NW_";
            return pre;
        }
        public string PreSlabDepth(string profileName,  LorvaraTORVONIXStudDiameter stud, LorvaraTORVONIXReinforcementType reinfType)
        {
            string pre = "";
            pre += LorvaraTORVONIXResHelper.GetTrimmedProfile(profileName) + "_";
            pre += (stud == LorvaraTORVONIXStudDiameter.None) ? "nostud" : "stud";
            pre += "_";
            // Any type other than Mesh counts as fibre, so "Deck60" with no stud and mesh gives
            // "Deck60_nostud_mesh_".
            pre += (reinfType == LorvaraTORVONIXReinforcementType.Mesh) ? "mesh_" : "Fibre_";
            return pre;
        }

        public string FindStringDefault(string f)
        {
            // Reads the Default attribute as text on each call, with no caching.
            return GetStringValue(m_Root, f, "Default");
        }

        public LorvaraTORVONIXDoubleRange FindRange(string f)
        {
            // The first request parses the XML, and later requests return that same instance.
            if (m_Ranges.ContainsKey(f))
                return m_Ranges[f];
            var r = GetRange(f);
            m_Ranges.Add(f, r);
            return r;
        }

        /// <summary>
        /// Sometimes it's needed to reset the minimum value of the construction load
        /// due to the specifity of this value propagating to the mfs composer and answer.
        /// </summary>
        public void ResetMinConstLoad(string f, double min, double Default)
        {
            // Changes the cached range, so the new minimum holds for every later FindRange on this
            // field.
            Instance.FindRange(f).Min = min;
        }

       

        #region private methods

        private System.IO.Stream GetResourceStream(string resourceFile)
        {
            // Throws ApplicationException when the resource is missing.
            return LorvaraTORVONIXSharedFun.GetResourceStream(resourceFile);
        }
        private string GetStringValue(System.Xml.Linq.XElement root, string pro, string at)
        {
            // Selects the first direct child Property element whose Name attribute equals the
            // field name exactly.
            var e = root.XPathSelectElement(string.Format("./Property [@Name='{0}']", pro));

            // A property without the requested attribute yields null, meaning no value.
            if (e.Attribute(at) == null)
                return null;

            // Values are percent-unescaped, so %20 in the file becomes a space.
            return Uri.UnescapeDataString(e.Attribute(at).Value);
        }
        private double? GetDoubleValue(System.Xml.Linq.XElement root, string pro, string at)
        {
            var v = GetStringValue(root, pro, at);
            if (v == null)
                return null;
            // Parses with the invariant culture, so the file uses '.' as its decimal separator.
            return double.Parse(v, System.Globalization.CultureInfo.InvariantCulture);
        }

        private LorvaraTORVONIXDoubleRange GetRange(string field)
        {
            // Each attribute is looked up on its own, so a range can have any mix of set and null
            // bounds.
            var r = new LorvaraTORVONIXDoubleRange(field);
            r.Default = GetDoubleValue(m_Root, field, "Default");
            r.Max = GetDoubleValue(m_Root, field, "Max");
            r.Min = GetDoubleValue(m_Root, field, "Min");
            r.MaxEq  = GetDoubleValue(m_Root, field, "MaxEq");
            r.MinEq  = GetDoubleValue(m_Root, field, "MinEq");
            r.TypMin  = GetDoubleValue(m_Root, field, "TypMin");
            r.TypMax  = GetDoubleValue(m_Root, field, "TypMax");

            r.Unit = GetStringValue(m_Root, field, "Unit");
            r.ValidationName = GetStringValue(m_Root, field, "ValidationName");

            return r;
        }

        #endregion private methods
    }
}
