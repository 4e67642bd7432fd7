/*
 * Builds a project holding a single model from an XML project file in the v2 layout.
 * ReadOldFormatFile loads the whole file, sets fixed design code, locale and CurVersion values,
 * then fills each section of the model by looking up Property elements under ./Input/{category}
 * through GetStringValue and GetValue. Additional loads come from three slot readers that scan a
 * fixed number of numbered slots and keep only slots with a non-zero dead or live part. Text
 * values are URI-unescaped, and numbers are parsed with the invariant culture, with blank read as
 * 0.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.IO;
using System.Globalization;
using System.Xml.Linq;
using System.Xml;
using System.Xml.XPath;

using TORVONIXDataModel;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using TORVONIXDataResources;

namespace ZenleRio.IO
{
  /// <summary>
  /// A helper class that provided to read old v2 file format
  /// </summary>
  public class LorvaraTORVONIXOldFormatHelper
  {
    #region Constructor

    /// <summary> The singelton instance </summary>
    public static LorvaraTORVONIXOldFormatHelper Instance = new LorvaraTORVONIXOldFormatHelper();

    #endregion
    #region Methods
    /// <summary> Gets LorvaraTORVONIXProject with one LorvaraTORVONIXModelData from old v2 format</summary>
    public LorvaraTORVONIXProject ReadOldFormatFile(string filePath)
    {
      // The project and the model are filled side by side, and the model is added to
      // project.Models only at the end.
      LorvaraTORVONIXProject project = new LorvaraTORVONIXProject();
      LorvaraTORVONIXModelData model = new LorvaraTORVONIXModelData();

      // XElement.Load reads the whole document into memory, so every later lookup runs against
      // root and not the file.
      XmlReader rdr = XmlReader.Create(filePath);          // create XML file reader
      XElement root = XElement.Load(rdr);                 // and load xml

      #region Default design Code
      // These values are fixed and are not read from the file, and project and model get the same
      // three.
      project.CurVersion = LorvaraTORVONIXCurVersion.TORVONIX;
      project.DesignCode = LorvaraTORVONIXDesignCode.BS5950;
      project.Locale = LorvaraTORVONIXLocale.UK;

      model.CurVersion = LorvaraTORVONIXCurVersion.TORVONIX;
      model.DesignCode = LorvaraTORVONIXDesignCode.BS5950;
      model.Locale = LorvaraTORVONIXLocale.UK;
      #endregion Default design Code

      #region Details
      // JobDetails / Input / Job 
      project.Details.ClientName = GetStringValue(root, "Job", "ClientName");
      // Every Details field goes through GetStringValue, so each property must exist in the file
      // even when its value is empty.
      project.Details.ClientCompany = GetStringValue(root, "Job", "ClientCompany");

      project.Name = GetStringValue(root, "Job", "InpProjectName");
      // A blank or whitespace name gives the model "Unnamed", while project.Name keeps the raw
      // string.
      model.Name =  string.IsNullOrWhiteSpace(project.Name)? "Unnamed": project.Name;

      project.Details.Location = GetStringValue(root, "Job", "Location");
      project.Details.Reference =  GetStringValue(root, "Job", "ProjectReference");
      // Reference, PreparedBy, CompanyName and Comments are copied from project to model;
      // ClientName, ClientCompany and Location stay on the project only, and SlabReference goes to
      // the model only.
      model.Details.Reference = project.Details.Reference;
      model.Details.SlabReference = GetStringValue(root, "Job", "SlabReference");
      project.Details.PreparedBy = GetStringValue(root, "Job", "CalculationBy");
      model.Details.PreparedBy = project.Details.PreparedBy;
      project.Details.CompanyName = GetStringValue(root, "Job", "CompanyName");
      model.Details.CompanyName = project.Details.CompanyName;
      project.Details.Comments = GetStringValue(root, "Job", "Comments");
      model.Details.Comments = project.Details.Comments;
      #endregion Details

      #region Span

      model.SpanData.SpanLength1 = GetValue(root, "GA", "SpanLength1");
      model.SpanData.SpanLength2 = GetValue(root, "GA", "SpanLength2");
      // Enum values are parsed as double and truncated to int before the cast, so "2" gives 2 and
      // a blank value gives 0; the cast does not check that the number names a defined member.
      model.SpanData.SpanType = (LorvaraTORVONIXSpanType)(int) GetValue(root, "GA", "DeckSpanType");
      model.SpanData.SupportWidth = GetValue(root, "GA", "SupportWidth");

      model.SpanData.DeckProppingNumber = (LorvaraTORVONIXDeckProppingNumber)(int) GetValue(root, "GA", "DeckPropping");
      model.SpanData.DeckPropWidth = GetValue(root, "GA", "DeckPropWidth");
      #endregion Span

      #region Loading
      model.UDLLoadingData.ImposedLoad = GetValue(root, "Loading", "UDLImposedLoad");
      model.UDLLoadingData.CeilingServices = GetValue(root, "Loading", "UDLCeilingServices");
      model.UDLLoadingData.Finishes = GetValue(root, "Loading", "UDLFinishes");
      model.UDLLoadingData.Partitions = GetValue(root, "Loading", "UDLPartitions");
      model.UDLLoadingData.ScreedDepth = GetValue(root, "Loading", "UDLScreedDepth");
      model.UDLLoadingData.ScreedDensity = GetValue(root, "Loading", "UDLScreedDensity");

      // Each of the three load kinds that yields any load sets ApplyAddLoading to true; if all
      // three are empty, the flag keeps whatever value the new model had.
      LorvaraTORVONIXParallelLoad[] parallelLoads = GetParallelLoads(root);
      if (parallelLoads.Length != 0)
      {
        model.AdditionalParallelLoads.AddRange(parallelLoads);
        model.ApplyAddLoading = true;
      }

      LorvaraTORVONIXPerpendicularLoad[] perpendicularLoads = GetPerpendicularLoads(root);
      if (perpendicularLoads.Length != 0)
      {
        model.AdditionalPerpendicularLoads.AddRange(perpendicularLoads);
        model.ApplyAddLoading = true;
      }

      LorvaraTORVONIXPointLoad[] pointLoads = GetPointLoads(root);
      if (pointLoads.Length != 0)
      {
        model.AdditionalPointLoads.AddRange(pointLoads);
        model.ApplyAddLoading = true;
      }
      #endregion Loading

      #region Steel
      model.ProfileData.Name = LorvaraTORVONIXResHelper.GetProfileFromTrimmed(GetStringValue(root, "Steel", "ProfileType"));
      model.ProfileData.Thk = GetValue(root, "Steel", "ProfileThickness");
      // The yield is parsed as a number and turned back into text with double.ToString, which uses
      // the current culture, so 280 is stored as "280".
      model.ProfileData.Grade = GetValue(root, "Steel", "ProfileYield").ToString();
      // The stored flag is reduced to a bool, where 0 gives false and any other value gives true,
      // and that bool is then converted to the shuttering type.
      model.ProfileData.PermanentShuttering = (LorvaraTORVONIXPermanentShuttering) !(GetValue(root, "Steel", "PermanentShuttering") == 0);
      #endregion Steel

      #region Slab
      // The concrete type is read before the grade because GetConGarde picks the list of grades by
      // type.
      LorvaraTORVONIXConcreteType conType = (LorvaraTORVONIXConcreteType)(int) GetValue(root, "Slab", "ConcreteType");
      model.SlabData.ConcreteGrade = GetConGarde(conType, GetStringValue(root, "Slab", "ConcreteGrade" ));
      model.SlabData.ConcreteType = conType;

      model.SlabData.Depth = GetValue(root, "Slab", "SlabDepth");
      model.SlabData.ModularRatio = GetValue(root, "Slab", "ModularRatio");
      model.SlabData.WetDensity = GetValue(root, "Slab", "WetDensity");
      model.SlabData.DryDensity = GetValue(root, "Slab", "DryDensity");
      // Continuity is always set to single span, whatever the file holds.
      model.SlabData.Continuity = LorvaraTORVONIXSlabContinuity.SINGLESPAN;

      model.ReinforcementData.ReinforcementType = (LorvaraTORVONIXReinforcementType)(int) GetValue(root, "Slab", "ReinforcementType");
      // The mesh type is converted straight from the raw text, with no parse to a number.
      model.ReinforcementData.MeshType = (LorvaraTORVONIXMeshType) GetStringValue(root, "Slab", "MeshType");
      model.ReinforcementData.MeshCover = GetValue(root, "Slab", "MeshCover");
      model.ReinforcementData.MeshYield = GetValue(root, "Slab", "MeshStress");
      model.ReinforcementData.MeshLayer = (LorvaraTORVONIXMeshLayer)(int) GetValue(root, "Slab", "MeshLayer");
      model.ReinforcementData.FibreDosage = (LorvaraTORVONIXFibreDosage)(int) GetValue(root, "Slab", "NovomeshDosage");

      model.BarData.Diameter = (LorvaraTORVONIXBarDiameter) GetValue(root, "Slab", "BarDiameter");
      model.BarData.Yield = GetValue(root, "Slab", "BarYieldStress");
      model.BarData.AxisDistance = GetValue(root, "Slab", "AxisDistance");

      model.StutData.Diameter = (LorvaraTORVONIXStudDiameter) GetValue(root, "Slab", "StudDiameter");
      // StudAccount is read twice: once as a flag that is true for any non-zero value, and once as
      // the count in Num, so 2 gives true and 2, and 0 gives false and 0.
      model.StutData.StudAccount = (LorvaraTORVONIXAccountForStud) ((int) GetValue(root, "Slab", "StudAccount") !=0);
      model.StutData.Num = (int) GetValue(root, "Slab", "StudAccount");
      #endregion Slab

      #region Shear/Analysis
      // Only a DesignMethod of exactly 1 selects FireEngineering; any other value, including a
      // blank read as 0, selects Simple.
      model.DesignSettings.FireDesignMethod = ( (int) GetValue(root, "Analysis", "DesignMethod")==1) ? LorvaraTORVONIXFireDesignMethod.FireEngineering : LorvaraTORVONIXFireDesignMethod.Simple; 
      model.DesignSettings.FireResistancePeriod = GetValue(root, "Analysis", "FireResistPeriod");
      model.DesignSettings.ProportionOfLiveLoad = GetValue(root, "Analysis", "Proportion");
      model.DesignSettings.ShearDsignMethod = (LorvaraTORVONIXShearDesignMethod)(int) GetValue(root, "Analysis", "LongShearMethod");
      #endregion Analysis

      #region Limits
      // The properties ending in T feed the no-ponding limits, and those ending in Abs feed the
      // absolute limits.
      model.DesignSettings.Def_ConstructionStageLimit = GetValue(root, "Analysis", "ConstrStage");
      model.DesignSettings.Def_ConstructionStageAbsoluteLimit = GetValue(root, "Analysis", "ConstrStageAbs");
      model.DesignSettings.Def_ConstructionStageNoPondingLimit = GetValue(root, "Analysis", "ConstrStageT");
      model.DesignSettings.Def_ConstructionStageNoPondingAbsoluteLimit = GetValue(root, "Analysis", "ConstrStageAbsT");
      model.DesignSettings.Def_ImposedLimit = GetValue(root, "Analysis", "ImposedLoad");
      model.DesignSettings.Def_ImposedAbsoluteLimit = GetValue(root, "Analysis", "ImposedLoadAbs");
      model.DesignSettings.Def_TotalLimit = GetValue(root, "Analysis", "TotalLoad");
      model.DesignSettings.Def_TotalAbsoluteLimit = GetValue(root, "Analysis", "TotalLoadAbs");

      model.DesignSettings.NaturalFrqLimit = GetValue(root, "Analysis", "Vibration");
      #endregion Limits

      #region Psi Factor      
      model.DesignSettings.Psf_Dead = GetValue(root, "Analysis", "DeadLoadPSF");
      model.DesignSettings.Psf_SDead = GetValue(root, "Analysis", "SupDeadLoadPSF");
      model.DesignSettings.Psf_Live = GetValue(root, "Analysis", "ImposedLoadPSF");
      model.DesignSettings.Psf_Fire = GetValue(root, "Analysis", "FireLoadPSF");
      #endregion Psi Factor

      #region Environment
      // Building category and the two environment flags are fixed and are not read from the file.
      model.DesignSettings.BuildingCategory = LorvaraTORVONIXBuildingCategory.Office;
      model.EnvironmentSettings.Details_IsExpanded = true;
      model.EnvironmentSettings.GA_IsEnabled = true;
      #endregion Environment

      // adding the model to project
      project.Models.Add(model);

      // The returned project always holds exactly one model.
      return project;
    }

    /// <summary> returns LorvaraTORVONIXConcreteGrade based on the grade </summary>
    public LorvaraTORVONIXConcreteGrade GetConGarde(LorvaraTORVONIXConcreteType conType, string grade)
    {
      // Only NWC and LWC are handled; any other type throws NotSupportedException. The grade text
      // drops its first character and the rest is parsed, so "C30" becomes 30 and is matched
      // against fcu; First throws InvalidOperationException when no grade in the list matches.
      if (conType == LorvaraTORVONIXConcreteType.NWC)
      {
        return LorvaraTORVONIXConcreteGrade.GetNWCGrades(LorvaraTORVONIXDesignCode.BS5950).First(item => item.fcu == double.Parse(grade.Substring(1)));
      }
      else if (conType == LorvaraTORVONIXConcreteType.LWC)
      {
        return LorvaraTORVONIXConcreteGrade.GetLWCGrades(LorvaraTORVONIXDesignCode.BS5950).First(item => item.fcu == double.Parse(grade.Substring(1)));
      }
      else
      {
        throw new System.NotSupportedException();
      }
    }

    /// <summary> Gets string from XElement document based on category and property given </summary>
    public string GetStringValue(XElement root, string cat, string pro)
    {
      // With cat "Job" and pro "ClientName" the path is ./Input/Job/Property[@Name='ClientName'],
      // and the first match is taken. If the element or its Value attribute is absent, the null
      // result is dereferenced and a NullReferenceException is thrown. Escapes such as %20 in the
      // value are turned back into their characters.
      return Uri.UnescapeDataString(root.XPathSelectElement($"./Input/{cat}/Property [@Name='{pro}']").Attribute("Value").Value);
    }

    /// <summary> wrapper that double.parse GetStringValue(root, cat, pro )</summary>
    public double GetValue(XElement root, string cat, string pro)
    {
      // A blank value gives 0, and text that is not a number throws FormatException from
      // ParseValue.
      return ParseValue(GetStringValue(root, cat, pro));
    }

    /// <summary> Parses a stored value, reading blank as 0 </summary>
    private static double ParseValue(string val)
    {
      // Blank or whitespace becomes 0. Any other text goes through double.Parse with the invariant
      // culture, so "2.5" reads the same on every machine.
      return string.IsNullOrWhiteSpace(val)? 0: double.Parse(val, CultureInfo.InvariantCulture);
    }

    /// <summary> This method Reads Parallel Load Data </summary>
    private LorvaraTORVONIXParallelLoad[] GetParallelLoads(XElement root)
    {
      // Slots are numbered 1 to 5 and the property names are built as L{slot}{field}Load2, for
      // example L1ColorLoad2. Parallel loads use the suffix 2, perpendicular loads 3 and point
      // loads 4. All eight properties are read before the check, so each one must exist even for
      // an empty slot.
      List<LorvaraTORVONIXParallelLoad> rst = new List<LorvaraTORVONIXParallelLoad>();
      for (int i = 0; i < 5; i++)
      {
        string col = GetStringValue(root, "ParallelLoads", string.Format("L{0}{1}Load{2}", i + 1, "Color", "2"));
        string nam = GetStringValue(root, "ParallelLoads", string.Format("L{0}{1}Load{2}", i + 1, "Name", "2"));
        string SDL = GetStringValue(root, "ParallelLoads", string.Format("L{0}{1}Load{2}", i + 1, "Dead", "2"));
        string LL = GetStringValue(root, "ParallelLoads", string.Format("L{0}{1}Load{2}", i + 1, "Live", "2"));
        string wid = GetStringValue(root, "ParallelLoads", string.Format("L{0}{1}Load{2}", i + 1, "Width", "2"));
        string thk = GetStringValue(root, "ParallelLoads", string.Format("L{0}{1}Load{2}", i + 1, "Thickness", "2"));
        string sta = GetStringValue(root, "ParallelLoads", string.Format("L{0}{1}Load{2}", i + 1, "Start", "2"));
        string end = GetStringValue(root, "ParallelLoads", string.Format("L{0}{1}Load{2}", i + 1, "End", "2"));
        // A slot is kept only if its dead or live part is non-zero. A blank value is read as 0,
        // like GetValue.
        if (ParseValue(SDL) != 0 || ParseValue(LL) != 0)
        {
          LorvaraTORVONIXParallelLoad load = new LorvaraTORVONIXParallelLoad();
          load.Name = nam;
          // The stored colour gets a leading "#", so "FF0000" becomes "#FF0000".
          load.Color = "#" + col;
          // Number keeps the slot index and not the position in the result, so if only slots 1 and
          // 3 are kept their numbers are 1 and 3.
          load.Number = i + 1;
          load.SuperDeadComponent = ParseValue(SDL);
          load.LiveComponenet = ParseValue(LL);
          load.Width = ParseValue(wid);
          load.Thickness = ParseValue(thk);
          load.StartDistance = ParseValue(sta);
          load.EndDistance = ParseValue(end);

          rst.Add(load);
        }
      }

      return rst.ToArray();
    }

    /// <summary> Reads the Point Load Data </summary>
    private LorvaraTORVONIXPointLoad[] GetPointLoads(XElement root)
    {
      // Point loads use five slots with suffix 4, and store Location and Length in place of start
      // and end distances.
      List<LorvaraTORVONIXPointLoad> rst = new List<LorvaraTORVONIXPointLoad>();
      for (int i = 0; i < 5; i++)
      {
        string col = GetStringValue(root, "PointLoads", string.Format("L{0}{1}Load{2}", i + 1, "Color", "4"));
        string nam = GetStringValue(root, "PointLoads", string.Format("L{0}{1}Load{2}", i + 1, "Name", "4"));
        string SDL = GetStringValue(root, "PointLoads", string.Format("L{0}{1}Load{2}", i + 1, "Dead", "4"));
        string LL = GetStringValue(root, "PointLoads", string.Format("L{0}{1}Load{2}", i + 1, "Live", "4"));
        string wid = GetStringValue(root, "PointLoads", string.Format("L{0}{1}Load{2}", i + 1, "Width", "4"));
        string thk = GetStringValue(root, "PointLoads", string.Format("L{0}{1}Load{2}", i + 1, "Thickness", "4"));
        string loc = GetStringValue(root, "PointLoads", string.Format("L{0}{1}Load{2}", i + 1, "Location", "4"));
        string len = GetStringValue(root, "PointLoads", string.Format("L{0}{1}Load{2}", i + 1, "Length", "4"));
        // A point load is kept only when its dead or live part is non-zero, with blank read as 0.
        if (ParseValue(SDL) != 0 || ParseValue(LL) != 0)
        {
          LorvaraTORVONIXPointLoad load = new LorvaraTORVONIXPointLoad();
          load.Name = nam;
          load.Color = "#" + col;
          load.Number = i + 1;
          load.SuperDeadComponent = ParseValue(SDL);
          load.LiveComponenet = ParseValue(LL);
          load.Width = ParseValue(wid);
          load.Thickness = ParseValue(thk);
          load.Location = ParseValue(loc);
          load.Length = ParseValue(len);

          rst.Add(load);
        }
      }

      return rst.ToArray();
    }

    /// <summary> Gets the Perpendicular Loads </summary>
    private LorvaraTORVONIXPerpendicularLoad[] GetPerpendicularLoads(XElement root)
    {
      List<LorvaraTORVONIXPerpendicularLoad> rst = new List<LorvaraTORVONIXPerpendicularLoad>();
      // Perpendicular loads use ten slots with suffix 3, numbered 1 to 10, and store a single
      // Location in place of start and end distances.
      for (int i = 0; i < 10; i++)
      {
        string col = GetStringValue(root, "PerpendicularLoads", string.Format("L{0}{1}Load{2}", i + 1, "Color", "3"));
        string nam = GetStringValue(root, "PerpendicularLoads", string.Format("L{0}{1}Load{2}", i + 1, "Name", "3"));
        string SDL = GetStringValue(root, "PerpendicularLoads", string.Format("L{0}{1}Load{2}", i + 1, "Dead", "3"));
        string LL = GetStringValue(root, "PerpendicularLoads", string.Format("L{0}{1}Load{2}", i + 1, "Live", "3"));
        string wid = GetStringValue(root, "PerpendicularLoads", string.Format("L{0}{1}Load{2}", i + 1, "Width", "3"));
        string thk = GetStringValue(root, "PerpendicularLoads", string.Format("L{0}{1}Load{2}", i + 1, "Thickness", "3"));
        string loc = GetStringValue(root, "PerpendicularLoads", string.Format("L{0}{1}Load{2}", i + 1, "Location", "3"));
        // A perpendicular load is kept only when its dead or live part is non-zero, with blank
        // read as 0.
        if (ParseValue(SDL) != 0 || ParseValue(LL) != 0)
        {
          LorvaraTORVONIXPerpendicularLoad load = new LorvaraTORVONIXPerpendicularLoad();
          load.Name = nam;
          load.Color = "#" + col;
          load.Number = i + 1;
          load.SuperDeadComponent = ParseValue(SDL);
          load.LiveComponenet = ParseValue(LL);
          load.Width = ParseValue(wid);
          load.Thickness = ParseValue(thk);
          load.Location = ParseValue(loc);

          rst.Add(load);
        }
      }

      // The result is empty when no slot has a load, and the caller checks Length to decide
      // whether to set ApplyAddLoading.
      return rst.ToArray();
    }

    #endregion Methods
  }
}
