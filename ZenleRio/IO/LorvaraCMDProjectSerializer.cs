/*
 * Converts a design project and its models to and from an XML tree, so a project can be saved to a
 * file and loaded back. Deserialize(fileName) reads the project header, keeps the file's
 * FormatVersion in a field, then builds one model per Model element. Each model section is handled
 * by one private method that takes a bool: true appends a child element to the parent, false reads
 * fields back from that child by path through the Get*Value helpers. Serialize mirrors the same
 * calls to build the tree that Serialize(project, fileName) saves. Format "2.0" files have their
 * construction load computed on load instead of read.
 */
using TORVONIXDataModel;
using TORVONIXDataResources;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using System.Xml.XPath;

namespace ZenleRio.IO
{
    /// <summary>
    /// Every section method has the same shape: the object to write or fill, the parent element,
    /// and a flag. With true it appends one child element named after the section; with false it
    /// reads that child's fields by the same names. Adding or renaming a field therefore means
    /// editing both branches of one method with the same element name, or saved files stop loading.
    /// </summary>
    public class LorvaraCMDProjectSerializer
    {
        /// <summary>
        /// The class has no constructor of its own, so the implicit public one lets callers create
        /// separate instances, and each of those has its own format field. Callers that use
        /// Instance all share one.
        /// </summary>
        public static LorvaraCMDProjectSerializer Instance = new LorvaraCMDProjectSerializer();

        /// <summary>
        /// Null until a project load sets it. A null value compares unequal to "2.0", so a model
        /// read without a prior project load takes the path that expects a stored ConstLoad.
        /// </summary>
        private string SerializationVersion;

        /// <summary>
        /// Builds a new project from the file and returns it only when every step succeeds. Any
        /// exception from a missing element, a bad number or an unknown load type propagates, so no
        /// partly filled project is returned.
        /// </summary>
        public LorvaraTORVONIXProject Deserialize(string fileName)
        {
            // The whole file is loaded into memory. A missing file or malformed XML throws here,
            // before the project object is created.
            XElement root = XElement.Load(fileName);
            LorvaraTORVONIXProject project = new LorvaraTORVONIXProject();
            // The root Name attribute and the VERSION, BuildNo, FormatVersion, CurVersion,
            // DesignCode and Locale elements are read with no null check, so a missing one throws.
            // version and buildNo are read but never used.
            project.Name = root.Attribute("Name").Value;
            string version = root.Element("VERSION").Value;
            string buildNo = root.Element("BuildNo").Value;
            // Stored on the instance rather than passed down, so the per-model readers can branch
            // on the file's format. Because Instance is a single shared object, a project load
            // must finish before another begins or models may be read with the wrong format. It is
            // only set here, so calling the model-level Deserialize directly uses whatever format
            // the last project load left.
            SerializationVersion = root.Element("FormatVersion").Value;
            // int.Parse is used directly here, without the empty-text check in GetIntValue, so an
            // empty CurVersion, DesignCode or Locale throws FormatException. Convert turns the
            // PrisaviaValue number that Serialize wrote back into the typed value.
            project.CurVersion = LorvaraTORVONIXCurVersion.Convert(int.Parse(root.Element("CurVersion").Value));
            project.DesignCode = LorvaraTORVONIXDesignCode.Convert(int.Parse(root.Element("DesignCode").Value));
            project.Locale = LorvaraTORVONIXLocale.Convert(int.Parse(root.Element("Locale").Value));
            // The path "./Details/..." is relative to root, so it finds only the project's own
            // Details child. Each model's Details sits under its Model element and is not matched
            // here.
            this.Details(project.Details, root, false);
            // This reads the ProjectEnvironmentSetting element, which Serialize writes beside the
            // Model elements.
            this.ProjectEnvironmentSettings(project.EnvironmentSettings, root, false);

            // Elements("Model") returns only direct children, in document order, so Models keeps
            // the order of the file. A file with no Model elements gives an empty list.
            foreach (var xml_model in root.Elements("Model"))
            {
                // This overload depends on SerializationVersion having been set a few lines above.
                project.Models.Add(this.Deserialize(xml_model));
            }

            return project;
        }

        /// <summary>
        /// Fills a new model from one Model element. Sections are found by name, so their order in
        /// the file does not matter. The order of the calls below matters only where one reader
        /// uses a value an earlier one set: DesignSettings needs DesignCode, and the construction
        /// load needs SpanData.
        /// </summary>
        public LorvaraTORVONIXModelData Deserialize(XElement xml_model)
        {
            LorvaraTORVONIXModelData model = new LorvaraTORVONIXModelData();
            // A missing Name, GUID or Index attribute throws NullReferenceException. Index is kept
            // as the attribute's text, not parsed.
            model.Name = xml_model.Attribute("Name").Value;
            model.GUID = xml_model.Attribute("GUID").Value;
            model.Index = xml_model.Attribute("Index").Value;
            // Each model carries its own CurVersion, DesignCode and Locale, read from its own
            // elements and independent of the project-level values.
            model.CurVersion = LorvaraTORVONIXCurVersion.Convert(int.Parse(xml_model.Element("CurVersion").Value));
            model.DesignCode = LorvaraTORVONIXDesignCode.Convert(int.Parse(xml_model.Element("DesignCode").Value));
            model.Locale = LorvaraTORVONIXLocale.Convert(int.Parse(xml_model.Element("Locale").Value));
            // Here the path is relative to the Model element, so it reads the model's own Details.
            this.Details(model.Details, xml_model, false);
            this.ProfileData(model, xml_model, false);
            this.SpanData(model, xml_model, false);
            this.SlabData(model, xml_model, false);
            this.BarData(model, xml_model, false);
            this.StutData(model, xml_model, false);
            this.ReinforcementData(model, xml_model, false);
            this.UDLLoadingData(model, xml_model, false);
            this.AdditionalLoadingData(model, xml_model, false);
            this.DesignSettings(model, xml_model, false);
            this.EnvironmentSettings(model, xml_model, false);
            // Format "2.0" files have no stored construction load, so it is derived here after all
            // other sections are read. It must run after SpanData and after DesignCode is set,
            // because it depends on both. Result is rounded to 2 places; e.g. BS5950 single span
            // of 2.5 gives max(1.5, 4.5/2.5 = 1.8) = 1.8.
            if(this.SerializationVersion == "2.0")
            {
                // Math.Round without a mode rounds half to even. For example, 4.5/1.6 = 2.8125
                // rounds to 2.81, and an infinite result stays infinite.
                model.UDLLoadingData.ConstLoad =  Math.Round(this.GetConstuctionLoad(model), 2);
            }
            return model;

        }
        /// <summary>
        /// Builds the project tree in memory only and does no file I/O. Elements are added in this
        /// order, which is the order they appear in the saved file.
        /// </summary>
        public XElement Serialize(LorvaraTORVONIXProject project)
        {
            XElement root = new XElement("TORVONIXProject", new XAttribute("Name", project.Name));
            // VERSION and BuildNo are read back on load. PRISAVIAVersion and CommonLibVersion are
            // written but never read by Deserialize.
            root.Add(new XElement("VERSION", LorvaraTORVONIXVersion.VERSION));
            root.Add(new XElement("PRISAVIAVersion", LorvaraTORVONIXVersion.EngineVersion));
            root.Add(new XElement("CommonLibVersion", LorvaraTORVONIXVersion.CommonLibVersion));
            root.Add(new XElement("BuildNo", LorvaraTORVONIXVersion.BuildNo));
            // The written format is fixed at "3.0", so every saved file stores ConstLoad and is
            // never recomputed on reload.
            root.Add(new XElement("FormatVersion", "3.0"));
            // The Label attribute is for anyone reading the file. On load, .Value returns only the
            // element's text, so the label is ignored and only PrisaviaValue matters.
            root.Add(new XElement("CurVersion", new XAttribute("Label", project.CurVersion.Label), project.CurVersion.PrisaviaValue));
            root.Add(new XElement("DesignCode", new XAttribute("Label", project.DesignCode.Label), project.DesignCode.PrisaviaValue));
            root.Add(new XElement("Locale", new XAttribute("Label", project.Locale.Label), project.Locale.PrisaviaValue));
            // PassedModels and FailedModels are written here but not read back by Deserialize.
            root.Add(new XElement("PassedModels", project.PassedModels));
            root.Add(new XElement("FailedModels", project.FailedModels));
            // Counts written for display only; they are not read back on load.
            root.Add(new XElement("TotalModels", project.Models.Count()));
            // Project Details and environment settings are appended before the models, so they are
            // siblings of the Model elements under the root.
            this.Details(project.Details, root, true);
            this.ProjectEnvironmentSettings(project.EnvironmentSettings, root, true);
            foreach (var model in project.Models)
            {
                // Serialize(model) does not use SerializationVersion, so a model can also be
                // written on its own.
                root.Add(this.Serialize(model));
            }
            return root;
        }

        /// <summary>
        /// Writes the model sections in the same order that Deserialize reads them. The XAttribute
        /// constructor throws ArgumentNullException if Name, GUID or Index is null.
        /// </summary>
        public XElement Serialize(LorvaraTORVONIXModelData model)
        {
            XElement xml_model = new XElement("Model", new XAttribute("Name", model.Name), new XAttribute("GUID", model.GUID), new XAttribute("Index", model.Index));
            xml_model.Add(new XElement("CurVersion", new XAttribute("Label", model.CurVersion.Label), model.CurVersion.PrisaviaValue));
            xml_model.Add(new XElement("DesignCode", new XAttribute("Label", model.DesignCode.Label), model.DesignCode.PrisaviaValue));
            xml_model.Add(new XElement("Locale", new XAttribute("Label", model.Locale.Label), model.Locale.PrisaviaValue));
            this.Details(model.Details, xml_model, true);
            this.ProfileData(model, xml_model, true);
            this.SpanData(model, xml_model, true);
            this.SlabData(model, xml_model, true);
            this.BarData(model, xml_model, true);
            this.StutData(model, xml_model, true);
            this.ReinforcementData(model, xml_model, true);
            this.UDLLoadingData(model, xml_model, true);
            this.AdditionalLoadingData(model, xml_model, true);
            this.DesignSettings(model, xml_model, true);
            this.EnvironmentSettings(model, xml_model, true);

            return xml_model;
        }

        /// <summary>
        /// The tree is built completely before Save runs. If building throws, the file on disk is
        /// left untouched.
        /// </summary>
        public void Serialize(LorvaraTORVONIXProject project, string fileName)
        {
            this.Serialize(project).Save(fileName);
        }

        /// <summary>
        /// Reads or writes the project-level last active model, depending on serailizeAction. The
        /// same method handles both directions so the element names stay in step.
        /// </summary>
        private void ProjectEnvironmentSettings(LorvaraTORVONIXProjectEnvironmentSettings environmentSettings, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                // The element name is the singular "ProjectEnvironmentSetting", and the reader
                // must use the same spelling.
                XElement ProjectEnvironmentSettings = new XElement("ProjectEnvironmentSetting");
                ProjectEnvironmentSettings.Add(new XElement("LastActiveModel", environmentSettings.LastActiveModel));
                xml.Add(ProjectEnvironmentSettings);
            }
            else
            {
                // If the ProjectEnvironmentSetting element is missing, GetStringValue throws. If
                // LastActiveModel is present but empty, the property is set to an empty string.
                environmentSettings.LastActiveModel = this.GetStringValue(xml, "ProjectEnvironmentSetting", "LastActiveModel");
            }
        }
        /// <summary>
        /// Shared by the project and each model: both write their own Details element under their
        /// own root.
        /// </summary>
        private void Details(LorvaraTORVONIXDetails details, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                // A null string property is written as an empty element, because XElement ignores
                // null content. On reload it comes back as an empty string, not null.
                XElement Details = new XElement("Details");
                Details.Add(new XElement("Location", details.Location));
                Details.Add(new XElement("ClientName", details.ClientName));
                Details.Add(new XElement("ClientCompany", details.ClientCompany));
                Details.Add(new XElement("Reference", details.Reference));
                Details.Add(new XElement("PreparedBy", details.PreparedBy));
                Details.Add(new XElement("CompanyName", details.CompanyName));
                Details.Add(new XElement("SlabReference", details.SlabReference));
                Details.Add(new XElement("CheckedBy", details.CheckedBy));
                Details.Add(new XElement("Comments", details.Comments));
                xml.Add(Details);
            }
            else
            {
                // The nine fields are read by the same names the writer used. If the Details
                // section or any one of these children is missing, the load fails.
                details.Location = this.GetStringValue(xml, "Details", "Location");
                details.ClientName = this.GetStringValue(xml, "Details", "ClientName");
                details.ClientCompany = this.GetStringValue(xml, "Details", "ClientCompany");
                details.Reference = this.GetStringValue(xml, "Details", "Reference");
                details.PreparedBy = this.GetStringValue(xml, "Details", "PreparedBy");
                details.CompanyName = this.GetStringValue(xml, "Details", "CompanyName");
                details.SlabReference = this.GetStringValue(xml, "Details", "SlabReference");
                details.CheckedBy = this.GetStringValue(xml, "Details", "CheckedBy");
                details.Comments = this.GetStringValue(xml, "Details", "Comments");
            }
        }

        private void BarData(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                XElement BarData = new XElement("BarData");
                // The diameter is stored as its Value number. The reader turns it back into the
                // typed diameter with an explicit cast from double.
                BarData.Add(new XElement("Diameter", model.BarData.Diameter.Value));
                BarData.Add(new XElement("AxisDistance", model.BarData.AxisDistance));
                BarData.Add(new XElement("Yield", model.BarData.Yield));
                xml.Add(BarData);
            }
            else
            {
                // Stored values are cast back into their types through explicit conversions.
                // Serialize writes Value, Label or PrisaviaValue for these fields, and each read must
                // stay matched to what its writer wrote.
                model.BarData.Diameter = (LorvaraTORVONIXBarDiameter)this.GetDoubleValue(xml, "BarData", "Diameter");
                // LINQ to XML writes doubles through XmlConvert, so the invariant-culture parse in
                // GetDoubleValue reads them back exactly, whatever the machine's locale.
                model.BarData.AxisDistance = this.GetDoubleValue(xml, "BarData", "AxisDistance");
                model.BarData.Yield = this.GetDoubleValue(xml, "BarData", "Yield");
            }
        }

        private void StutData(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                XElement StutData = new XElement("StutData");
                // StudAccount is read back through GetBoolValue and then cast, so the
                // PrisaviaValue text written here must parse as "true" or "false".
                StutData.Add(new XElement("StudAccount", new XAttribute("Label", model.StutData.StudAccount.Label), model.StutData.StudAccount.PrisaviaValue));
                // Only the numeric Value is written. The matching cast from double rebuilds the
                // typed stud diameter.
                StutData.Add(new XElement("Diameter", model.StutData.Diameter.Value));
                StutData.Add(new XElement("Num", model.StutData.Num));
                xml.Add(StutData);
            }
            else
            {
                model.StutData.StudAccount = (LorvaraTORVONIXAccountForStud)this.GetBoolValue(xml, "StutData", "StudAccount");
                model.StutData.Diameter = (LorvaraTORVONIXStudDiameter)this.GetDoubleValue(xml, "StutData", "Diameter");
                // An empty Num element reads as 0 through GetIntValue rather than throwing.
                model.StutData.Num = this.GetIntValue(xml, "StutData", "Num");
            }
        }

        private void ReinforcementData(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                XElement ReinforcementData = new XElement("ReinforcementData");
                // ReinforcementType, MeshType and MeshLayer each write PrisaviaValue as text with
                // Label as an attribute. The reader parses ReinforcementType and MeshLayer as
                // ints, and MeshType as a string.
                ReinforcementData.Add(new XElement("ReinforcementType", new XAttribute("Label", model.ReinforcementData.ReinforcementType.Label), model.ReinforcementData.ReinforcementType.PrisaviaValue));
                ReinforcementData.Add(new XElement("MeshType", new XAttribute("Label", model.ReinforcementData.MeshType.Label), model.ReinforcementData.MeshType.PrisaviaValue));
                ReinforcementData.Add(new XElement("MeshLayer", new XAttribute("Label", model.ReinforcementData.MeshLayer.Label), model.ReinforcementData.MeshLayer.PrisaviaValue));
                ReinforcementData.Add(new XElement("MeshCover", model.ReinforcementData.MeshCover));
                ReinforcementData.Add(new XElement("MeshYield", model.ReinforcementData.MeshYield));
                // Fibre elements are written only when set, so a file may lack them; on load they
                // are only looked up for the fibre reinforcement type.
                if (model.ReinforcementData.FibreType != null)
                {
                    // The fibre's ID is the element text and its name is only a label. Load uses
                    // the ID alone to find the fibre in the resource list.
                    ReinforcementData.Add(new XElement("FibreType", new XAttribute("Label", model.ReinforcementData.FibreType.FibreTypeName), model.ReinforcementData.FibreType.ID));
                }
                if (model.ReinforcementData.FibreDosage != null)
                {
                    // Only the dosage Value is stored. The reader turns it back with an explicit
                    // cast from double.
                    ReinforcementData.Add(new XElement("FibreDosage", model.ReinforcementData.FibreDosage.Value));
                }
                xml.Add(ReinforcementData);
            }
            else
            {
                // This must be read first, because the fibre branch below tests its PrisaviaValue.
                model.ReinforcementData.ReinforcementType = (LorvaraTORVONIXReinforcementType)this.GetIntValue(xml, "ReinforcementData", "ReinforcementType");
                // MeshType and ConcreteGrade are restored from their string text, while the other
                // reinforcement fields are restored from numbers.
                model.ReinforcementData.MeshType = (LorvaraTORVONIXMeshType)this.GetStringValue(xml, "ReinforcementData", "MeshType");
                model.ReinforcementData.MeshLayer = (LorvaraTORVONIXMeshLayer)this.GetIntValue(xml, "ReinforcementData", "MeshLayer");
                model.ReinforcementData.MeshCover = this.GetDoubleValue(xml, "ReinforcementData", "MeshCover");
                model.ReinforcementData.MeshYield = this.GetDoubleValue(xml, "ReinforcementData", "MeshYield");

                // Fibre data is only read when the reinforcement type value is 0; for any other
                // type the fibre fields keep whatever the new model already holds.
                if (model.ReinforcementData.ReinforcementType != null && model.ReinforcementData.ReinforcementType.PrisaviaValue == 0)
                {
                    // The fibre list comes from resources and is loaded once for each model that
                    // takes this branch.
                    List<LorvaraTORVONIXFibreType> allFibreTypes = LorvaraTORVONIXResourceManager.LoadFibreTypeData();
                    // A missing, empty or non-integer FibreType falls back to the fibre with ID 4.
                    // An ID that parses but matches no known fibre instead becomes PleaseSelect.
                    try
                    {
                        // An empty FibreType element reads as 0 through GetIntValue rather than
                        // throwing, so it goes through the ID lookup below with ID 0.
                        int fibreTypeID = this.GetIntValue(xml, "ReinforcementData", "FibreType");
                        // If several fibres share an ID, the first match in the resource list
                        // wins. No match gives null, which the next line turns into PleaseSelect.
                        LorvaraTORVONIXFibreType fibre = allFibreTypes.Where(ft => ft.ID == fibreTypeID).FirstOrDefault();
                        model.ReinforcementData.FibreType = fibre == null ? LorvaraTORVONIXFibreType.PleaseSelect : fibre;
                    }
                    catch
                    {
                        // First() throws if the resource list contains no fibre with ID 4.
                        model.ReinforcementData.FibreType = allFibreTypes.Where(x => x.ID == 4).First();
                    }
                    // FibreDosage is written only when set, so it is read only when present.
                    if (xml.Element("ReinforcementData").Element("FibreDosage") != null)
                        model.ReinforcementData.FibreDosage = (LorvaraTORVONIXFibreDosage)this.GetDoubleValue(xml, "ReinforcementData", "FibreDosage");
                }
            }
        }

        private void ProfileData(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                XElement ProfileData = new XElement("ProfileData");
                // Grade is written as its raw value and read back as a plain string, unlike the
                // slab's concrete grade, which goes through a typed cast.
                ProfileData.Add(new XElement("Name", model.ProfileData.Name));
                ProfileData.Add(new XElement("Thk", model.ProfileData.Thk));
                ProfileData.Add(new XElement("Grade", model.ProfileData.Grade));
                // PermanentShuttering, like StudAccount, is read back through GetBoolValue and a
                // cast, so its PrisaviaValue text must parse as a bool.
                ProfileData.Add(new XElement("PermanentShuttering", new XAttribute("Label", model.ProfileData.PermanentShuttering.Label), model.ProfileData.PermanentShuttering.PrisaviaValue));
                xml.Add(ProfileData);
            }
            else
            {
                model.ProfileData.Name = this.GetStringValue(xml, "ProfileData", "Name");
                // Thickness is stored as a double. An empty element reads as 0.
                model.ProfileData.Thk = this.GetDoubleValue(xml, "ProfileData", "Thk");
                model.ProfileData.Grade = this.GetStringValue(xml, "ProfileData", "Grade");
                model.ProfileData.PermanentShuttering = (LorvaraTORVONIXPermanentShuttering)this.GetBoolValue(xml, "ProfileData", "PermanentShuttering");
            }
        }

        private void SpanData(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                XElement SpanData = new XElement("SpanData");
                SpanData.Add(new XElement("SpanLength1", model.SpanData.SpanLength1));
                SpanData.Add(new XElement("SpanLength2", model.SpanData.SpanLength2));
                // A bool written through XmlConvert becomes "true" or "false", which bool.Parse in
                // GetBoolValue accepts.
                SpanData.Add(new XElement("EqualSpans", model.SpanData.EqualSpans));
                SpanData.Add(new XElement("SpanType", new XAttribute("Label", model.SpanData.SpanType.Label), model.SpanData.SpanType.PrisaviaValue));
                SpanData.Add(new XElement("SupportWidth", model.SpanData.SupportWidth));
                SpanData.Add(new XElement("DeckPropWidth", model.SpanData.DeckPropWidth));
                // DeckProppingNumber is restored through Convert on the int, unlike SpanType,
                // which uses a cast.
                SpanData.Add(new XElement("DeckProppingNumber", new XAttribute("Label", model.SpanData.DeckProppingNumber.Label), model.SpanData.DeckProppingNumber.PrisaviaValue));
                xml.Add(SpanData);
            }
            else
            {
                model.SpanData.SpanLength1 = this.GetDoubleValue(xml, "SpanData", "SpanLength1");
                // SpanLength2 is read for every span type. GetConstuctionLoad uses it only when
                // SpanType is DOUBLESPAN.
                model.SpanData.SpanLength2 = this.GetDoubleValue(xml, "SpanData", "SpanLength2");
                model.SpanData.EqualSpans = this.GetBoolValue(xml, "SpanData", "EqualSpans");
                // SpanType is restored from its PrisaviaValue int. GetConstuctionLoad compares it
                // against DOUBLESPAN after this runs.
                model.SpanData.SpanType = (LorvaraTORVONIXSpanType)this.GetIntValue(xml, "SpanData", "SpanType");
                model.SpanData.SupportWidth = this.GetDoubleValue(xml, "SpanData", "SupportWidth");
                model.SpanData.DeckPropWidth = this.GetDoubleValue(xml, "SpanData", "DeckPropWidth");
                model.SpanData.DeckProppingNumber = LorvaraTORVONIXDeckProppingNumber.Convert(this.GetIntValue(xml, "SpanData", "DeckProppingNumber"));
            }
        }
        private void SlabData(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                XElement SlabData = new XElement("SlabData");
                // Depth, the densities and the modular ratio are all plain doubles, and empty
                // elements read back as 0.
                SlabData.Add(new XElement("Depth", model.SlabData.Depth));
                // Only the grade label is stored, and it is read back by string cast in SlabData.
                SlabData.Add(new XElement("ConcreteGrade", model.SlabData.ConcreteGrade.Label));
                SlabData.Add(new XElement("ConcreteType", new XAttribute("Label", model.SlabData.ConcreteType.Label), model.SlabData.ConcreteType.PrisaviaValue));
                SlabData.Add(new XElement("Continuity", new XAttribute("Label", model.SlabData.Continuity.Label), model.SlabData.Continuity.PrisaviaValue));
                SlabData.Add(new XElement("DryDensity", model.SlabData.DryDensity));
                SlabData.Add(new XElement("WetDensity", model.SlabData.WetDensity));
                SlabData.Add(new XElement("ModularRatio", model.SlabData.ModularRatio));
                xml.Add(SlabData);
            }
            else
            {
                model.SlabData.Depth = this.GetDoubleValue(xml, "SlabData", "Depth");
                // The grade is rebuilt from the label text written by the serializer, so the label
                // must match one the cast recognises.
                model.SlabData.ConcreteGrade = (LorvaraTORVONIXConcreteGrade)this.GetStringValue(xml, "SlabData", "ConcreteGrade");
                // ConcreteType and Continuity are stored as PrisaviaValue ints and read back
                // through casts from int.
                model.SlabData.ConcreteType = (LorvaraTORVONIXConcreteType)this.GetIntValue(xml, "SlabData", "ConcreteType");
                model.SlabData.Continuity = (LorvaraTORVONIXSlabContinuity)this.GetIntValue(xml, "SlabData", "Continuity");
                model.SlabData.DryDensity = this.GetDoubleValue(xml, "SlabData", "DryDensity");
                model.SlabData.WetDensity = this.GetDoubleValue(xml, "SlabData", "WetDensity");
                model.SlabData.ModularRatio = this.GetDoubleValue(xml, "SlabData", "ModularRatio");
            }
        }
        private void UDLLoadingData(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                XElement UDLLoadingData = new XElement("UDLLoadingData");
                UDLLoadingData.Add(new XElement("CeilingServices", model.UDLLoadingData.CeilingServices));
                UDLLoadingData.Add(new XElement("Finishes", model.UDLLoadingData.Finishes));
                UDLLoadingData.Add(new XElement("ImposedLoad", model.UDLLoadingData.ImposedLoad));
                UDLLoadingData.Add(new XElement("Partitions", model.UDLLoadingData.Partitions));
                UDLLoadingData.Add(new XElement("ScreedDensity", model.UDLLoadingData.ScreedDensity));
                UDLLoadingData.Add(new XElement("ScreedDepth", model.UDLLoadingData.ScreedDepth));
                // ConstLoad is always written. Since the written format is never "2.0", a saved
                // file keeps the value it was saved with.
                UDLLoadingData.Add(new XElement("ConstLoad", model.UDLLoadingData.ConstLoad));
                xml.Add(UDLLoadingData);
            }
            else
            {
                model.UDLLoadingData.CeilingServices = this.GetDoubleValue(xml, "UDLLoadingData", "CeilingServices");
                model.UDLLoadingData.Finishes = this.GetDoubleValue(xml, "UDLLoadingData", "Finishes");
                // The loading values are plain doubles. Each element must exist, and an empty one
                // reads as 0.
                model.UDLLoadingData.ImposedLoad = this.GetDoubleValue(xml, "UDLLoadingData", "ImposedLoad");
                model.UDLLoadingData.Partitions = this.GetDoubleValue(xml, "UDLLoadingData", "Partitions");
                model.UDLLoadingData.ScreedDensity = this.GetDoubleValue(xml, "UDLLoadingData", "ScreedDensity");
                model.UDLLoadingData.ScreedDepth = this.GetDoubleValue(xml, "UDLLoadingData", "ScreedDepth");
                // Skipped for format "2.0" because such files carry no ConstLoad; Deserialize
                // fills it in afterwards. Every other format version is expected to contain the
                // element.
                if (this.SerializationVersion != "2.0")
                {
                    model.UDLLoadingData.ConstLoad = this.GetDoubleValue(xml, "UDLLoadingData", "ConstLoad");
                }
            }
        }
        private void AdditionalLoadingData(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                // ApplyAddLoading is an attribute on the container, not a child element. That is
                // why the reader's Elements() loop sees only the AdditionalLoad children.
                XElement AdditionalLoads = new XElement("AdditionalLoads", new XAttribute("ApplyAddLoading", model.ApplyAddLoading));
                // Loads of all three kinds are written into one list, grouped by kind in this
                // order: parallel, perpendicular, point. Each element's Type tells the reader
                // which list it belongs to.
                List<LorvaraTORVONIXLoad> All_AdditionalLoads = new List<LorvaraTORVONIXLoad>();
                // The three lists are written one after another. On reload each load returns to
                // its own list in its original relative order, because each list is read back in
                // document order.
                All_AdditionalLoads.AddRange(model.AdditionalParallelLoads);
                All_AdditionalLoads.AddRange(model.AdditionalPerpendicularLoads);
                All_AdditionalLoads.AddRange(model.AdditionalPointLoads);

                foreach (var load in All_AdditionalLoads)
                {
                    XElement AdditionalLoad = new XElement("AdditionalLoad");
                    // An enum written as content becomes its member name, such as "Parallel". That
                    // is the text the reader compares against ToString.
                    AdditionalLoad.Add(new XElement("Type", load.Type));
                    AdditionalLoad.Add(new XElement("Name", load.Name));
                    AdditionalLoad.Add(new XElement("Number", load.Number));
                    // The element name uses the property's spelling, LiveComponenet, and the
                    // reader looks up the same spelling.
                    AdditionalLoad.Add(new XElement("LiveComponenet", load.LiveComponenet));
                    AdditionalLoad.Add(new XElement("SuperDeadComponent", load.SuperDeadComponent));
                    AdditionalLoad.Add(new XElement("Width", load.Width));
                    AdditionalLoad.Add(new XElement("Thickness", load.Thickness));
                    // A null Color is written as an empty element and comes back as an empty
                    // string.
                    AdditionalLoad.Add(new XElement("Color", load.Color));

                    // Only the fields of the load's own kind are written; a Type value outside
                    // these three writes the shared fields alone and cannot be read back.
                    if (load.Type == LorvaraTORVONIXLoad.AdditionalLoadType.Parallel)
                    {
                        // The cast assumes the runtime class matches Type. A load whose Type says
                        // Parallel but which is another class throws InvalidCastException here and
                        // stops the save.
                        AdditionalLoad.Add(new XElement("StartDistance", ((LorvaraTORVONIXParallelLoad)load).StartDistance));
                        AdditionalLoad.Add(new XElement("EndDistance", ((LorvaraTORVONIXParallelLoad)load).EndDistance));
                    }
                    else if (load.Type == LorvaraTORVONIXLoad.AdditionalLoadType.Perpendicular)
                    {
                        // Perpendicular and point loads both store a Location element. The reader
                        // reads it only inside the branch for that load's type.
                        AdditionalLoad.Add(new XElement("Location", ((LorvaraTORVONIXPerpendicularLoad)load).Location));
                    }
                    else if (load.Type == LorvaraTORVONIXLoad.AdditionalLoadType.Point)
                    {
                        AdditionalLoad.Add(new XElement("Length", ((LorvaraTORVONIXPointLoad)load).Length));
                        AdditionalLoad.Add(new XElement("Location", ((LorvaraTORVONIXPointLoad)load).Location));
                    }


                    AdditionalLoads.Add(AdditionalLoad);
                }

                xml.Add(AdditionalLoads);
            }
            else
            {
                // Unlike the section readers, this reads directly, so a missing AdditionalLoads
                // element or attribute throws.
                model.ApplyAddLoading = bool.Parse(xml.Element("AdditionalLoads").Attribute("ApplyAddLoading").Value);

                // Every child element is treated as a load; any child with an unknown Type aborts
                // the load with NotSupportedException.
                var all_AdditionalLoads = xml.Element("AdditionalLoads").Elements();

                foreach (var AdditionalLoad in all_AdditionalLoads)
                {
                    // A load element with no Type child throws NullReferenceException here.
                    string type = AdditionalLoad.Element("Type").Value;
                    LorvaraTORVONIXLoad load = null;
                    // Type text is matched against the enum names as written by ToString on save,
                    // so renaming an enum member breaks older files.
                    if (type == LorvaraTORVONIXLoad.AdditionalLoadType.Parallel.ToString())
                    {
                        load = new LorvaraTORVONIXParallelLoad();
                        ((LorvaraTORVONIXParallelLoad)load).StartDistance = double.Parse(AdditionalLoad.Element("StartDistance").Value, CultureInfo.InvariantCulture);
                        ((LorvaraTORVONIXParallelLoad)load).EndDistance = double.Parse(AdditionalLoad.Element("EndDistance").Value, CultureInfo.InvariantCulture);
                        // Loads are appended to the model's lists, and the lists are not cleared
                        // first.
                        model.AdditionalParallelLoads.Add((LorvaraTORVONIXParallelLoad)load);
                    }
                    else if (type == LorvaraTORVONIXLoad.AdditionalLoadType.Perpendicular.ToString())
                    {
                        load = new LorvaraTORVONIXPerpendicularLoad();
                        ((LorvaraTORVONIXPerpendicularLoad)load).Location = double.Parse(AdditionalLoad.Element("Location").Value, CultureInfo.InvariantCulture);
                        model.AdditionalPerpendicularLoads.Add((LorvaraTORVONIXPerpendicularLoad)load);
                    }
                    else if (type == LorvaraTORVONIXLoad.AdditionalLoadType.Point.ToString())
                    {
                        load = new LorvaraTORVONIXPointLoad();
                        ((LorvaraTORVONIXPointLoad)load).Length = double.Parse(AdditionalLoad.Element("Length").Value, CultureInfo.InvariantCulture);
                        ((LorvaraTORVONIXPointLoad)load).Location = double.Parse(AdditionalLoad.Element("Location").Value, CultureInfo.InvariantCulture);
                        model.AdditionalPointLoads.Add((LorvaraTORVONIXPointLoad)load);
                    }
                    else
                    {
                        throw new NotSupportedException();
                    }

                    // Shared fields are filled in after the load has already been added to its
                    // list. This is fine because the list holds the same object.
                    load.Name = AdditionalLoad.Element("Name").Value;
                    // Number uses int.Parse with the current culture and no empty-text check, so
                    // an empty Number throws FormatException.
                    load.Number = int.Parse(AdditionalLoad.Element("Number").Value);
                    load.LiveComponenet = double.Parse(AdditionalLoad.Element("LiveComponenet").Value, CultureInfo.InvariantCulture);
                    load.SuperDeadComponent = double.Parse(AdditionalLoad.Element("SuperDeadComponent").Value, CultureInfo.InvariantCulture);
                    load.Width = double.Parse(AdditionalLoad.Element("Width").Value, CultureInfo.InvariantCulture);
                    load.Thickness = double.Parse(AdditionalLoad.Element("Thickness").Value, CultureInfo.InvariantCulture);
                    // Color is copied as text with no parsing.
                    load.Color = AdditionalLoad.Element("Color").Value;
                }
            }
        }
        private void DesignSettings(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                XElement DesignSettings = new XElement("DesignSettings");
                // BuildingCategory is written as its Id, not a PrisaviaValue, and is read back through
                // an int cast.
                DesignSettings.Add(new XElement("BuildingCategory", new XAttribute("Label", model.DesignSettings.BuildingCategory.Label), model.DesignSettings.BuildingCategory.Id));
                // The element name keeps the property's spelling, ShearDsignMethod, and the reader
                // uses the same name.
                DesignSettings.Add(new XElement("ShearDsignMethod", new XAttribute("Label", model.DesignSettings.ShearDsignMethod.Label), model.DesignSettings.ShearDsignMethod.PrisaviaValue));
                DesignSettings.Add(new XElement("FireDesignMethod", new XAttribute("Label", model.DesignSettings.FireDesignMethod.Label), model.DesignSettings.FireDesignMethod.PrisaviaValue));
                // FireResistancePeriod and the other values after it are plain doubles, written
                // through XmlConvert and read back with the invariant culture.
                DesignSettings.Add(new XElement("FireResistancePeriod", model.DesignSettings.FireResistancePeriod));
                DesignSettings.Add(new XElement("ProportionOfLiveLoad", model.DesignSettings.ProportionOfLiveLoad));
                DesignSettings.Add(new XElement("Psf_Dead", model.DesignSettings.Psf_Dead));
                DesignSettings.Add(new XElement("Psf_Live", model.DesignSettings.Psf_Live));
                DesignSettings.Add(new XElement("Psf_SDead", model.DesignSettings.Psf_SDead));
                DesignSettings.Add(new XElement("Psf_Fire", model.DesignSettings.Psf_Fire));
                DesignSettings.Add(new XElement("NaturalFrqLimit", model.DesignSettings.NaturalFrqLimit));
                DesignSettings.Add(new XElement("Def_ConstructionStageAbsoluteLimit", model.DesignSettings.Def_ConstructionStageAbsoluteLimit));
                DesignSettings.Add(new XElement("Def_ConstructionStageNoPondingAbsoluteLimit", model.DesignSettings.Def_ConstructionStageNoPondingAbsoluteLimit));
                DesignSettings.Add(new XElement("Def_ImposedAbsoluteLimit", model.DesignSettings.Def_ImposedAbsoluteLimit));
                DesignSettings.Add(new XElement("Def_TotalAbsoluteLimit", model.DesignSettings.Def_TotalAbsoluteLimit));
                DesignSettings.Add(new XElement("Def_ConstructionStageLimit", model.DesignSettings.Def_ConstructionStageLimit));
                DesignSettings.Add(new XElement("Def_ConstructionStageNoPondingLimit", model.DesignSettings.Def_ConstructionStageNoPondingLimit));
                DesignSettings.Add(new XElement("Def_ImposedLimit", model.DesignSettings.Def_ImposedLimit));
                DesignSettings.Add(new XElement("Def_TotalLimit", model.DesignSettings.Def_TotalLimit));
                xml.Add(DesignSettings);
            }
            else
            {
                // An empty BuildingCategory reads as 0 before the cast from int.
                model.DesignSettings.BuildingCategory = (LorvaraTORVONIXBuildingCategory)this.GetIntValue(xml, "DesignSettings", "BuildingCategory");
                // The shear method is stored as its PrisaviaValue and restored with a cast from
                // int.
                model.DesignSettings.ShearDsignMethod = (LorvaraTORVONIXShearDesignMethod)this.GetIntValue(xml, "DesignSettings", "ShearDsignMethod");
                // The fire method depends on the design code, so the model's DesignCode must be
                // read before DesignSettings.
                model.DesignSettings.FireDesignMethod = LorvaraTORVONIXFireDesignMethod.Convert(this.GetIntValue(xml, "DesignSettings", "FireDesignMethod"), model.DesignCode);
                // Each remaining setting must be present under DesignSettings or GetStringValue
                // throws. Empty ones become 0.
                model.DesignSettings.FireResistancePeriod = this.GetDoubleValue(xml, "DesignSettings", "FireResistancePeriod");
                model.DesignSettings.ProportionOfLiveLoad = this.GetDoubleValue(xml, "DesignSettings", "ProportionOfLiveLoad");
                model.DesignSettings.Psf_Dead = this.GetDoubleValue(xml, "DesignSettings", "Psf_Dead");
                model.DesignSettings.Psf_Live = this.GetDoubleValue(xml, "DesignSettings", "Psf_Live");
                model.DesignSettings.Psf_SDead = this.GetDoubleValue(xml, "DesignSettings", "Psf_SDead");
                model.DesignSettings.Psf_Fire = this.GetDoubleValue(xml, "DesignSettings", "Psf_Fire");
                model.DesignSettings.NaturalFrqLimit = this.GetDoubleValue(xml, "DesignSettings", "NaturalFrqLimit");
                model.DesignSettings.Def_ConstructionStageAbsoluteLimit = this.GetDoubleValue(xml, "DesignSettings", "Def_ConstructionStageAbsoluteLimit");
                model.DesignSettings.Def_ConstructionStageNoPondingAbsoluteLimit = this.GetDoubleValue(xml, "DesignSettings", "Def_ConstructionStageNoPondingAbsoluteLimit");
                model.DesignSettings.Def_ImposedAbsoluteLimit = this.GetDoubleValue(xml, "DesignSettings", "Def_ImposedAbsoluteLimit");
                model.DesignSettings.Def_TotalAbsoluteLimit = this.GetDoubleValue(xml, "DesignSettings", "Def_TotalAbsoluteLimit");
                model.DesignSettings.Def_ConstructionStageLimit = this.GetDoubleValue(xml, "DesignSettings", "Def_ConstructionStageLimit");
                model.DesignSettings.Def_ConstructionStageNoPondingLimit = this.GetDoubleValue(xml, "DesignSettings", "Def_ConstructionStageNoPondingLimit");
                model.DesignSettings.Def_ImposedLimit = this.GetDoubleValue(xml, "DesignSettings", "Def_ImposedLimit");
                model.DesignSettings.Def_TotalLimit = this.GetDoubleValue(xml, "DesignSettings", "Def_TotalLimit");
            }
        }

        private void EnvironmentSettings(LorvaraTORVONIXModelData model, XElement xml, bool serailizeAction)
        {
            if (serailizeAction)
            {
                // Fourteen bool flags are written as separate child elements under
                // EnvironmentSettings.
                XElement EnvironmentSettings = new XElement("EnvironmentSettings");
                EnvironmentSettings.Add(new XElement("Details_IsExpanded", model.EnvironmentSettings.Details_IsExpanded));
                EnvironmentSettings.Add(new XElement("GA_IsEnabled", model.EnvironmentSettings.GA_IsEnabled));
                EnvironmentSettings.Add(new XElement("GA_IsExpanded", model.EnvironmentSettings.GA_IsExpanded));
                EnvironmentSettings.Add(new XElement("Loading_IsEnabled", model.EnvironmentSettings.Loading_IsEnabled));
                EnvironmentSettings.Add(new XElement("Loading_IsExpanded", model.EnvironmentSettings.Loading_IsExpanded));
                EnvironmentSettings.Add(new XElement("Profile_IsEnabled", model.EnvironmentSettings.Profile_IsEnabled));
                EnvironmentSettings.Add(new XElement("Profile_IsExpanded", model.EnvironmentSettings.Profile_IsExpanded));
                EnvironmentSettings.Add(new XElement("Slab_IsEnabled", model.EnvironmentSettings.Slab_IsEnabled));
                EnvironmentSettings.Add(new XElement("Slab_IsExpanded", model.EnvironmentSettings.Slab_IsExpanded));
                EnvironmentSettings.Add(new XElement("Slab_IsVisited", model.EnvironmentSettings.Slab_IsVisited));
                EnvironmentSettings.Add(new XElement("Analysis_IsEnabled", model.EnvironmentSettings.Analysis_IsEnabled));
                EnvironmentSettings.Add(new XElement("Analysis_IsExpanded", model.EnvironmentSettings.Analysis_IsExpanded));
                EnvironmentSettings.Add(new XElement("IsVisited", model.EnvironmentSettings.IsVisited));
                EnvironmentSettings.Add(new XElement("Report", model.EnvironmentSettings.Report));
                xml.Add(EnvironmentSettings);
            }
            else
            {
                // An empty flag reads as false. A missing one throws, like every other section
                // field read through GetStringValue.
                model.EnvironmentSettings.Details_IsExpanded = this.GetBoolValue(xml, "EnvironmentSettings", "Details_IsExpanded");
                model.EnvironmentSettings.GA_IsEnabled = this.GetBoolValue(xml, "EnvironmentSettings", "GA_IsEnabled");
                model.EnvironmentSettings.GA_IsExpanded = this.GetBoolValue(xml, "EnvironmentSettings", "GA_IsExpanded");
                model.EnvironmentSettings.Loading_IsEnabled = this.GetBoolValue(xml, "EnvironmentSettings", "Loading_IsEnabled");
                model.EnvironmentSettings.Loading_IsExpanded = this.GetBoolValue(xml, "EnvironmentSettings", "Loading_IsExpanded");
                model.EnvironmentSettings.Profile_IsEnabled = this.GetBoolValue(xml, "EnvironmentSettings", "Profile_IsEnabled");
                model.EnvironmentSettings.Profile_IsExpanded = this.GetBoolValue(xml, "EnvironmentSettings", "Profile_IsExpanded");
                model.EnvironmentSettings.Slab_IsEnabled = this.GetBoolValue(xml, "EnvironmentSettings", "Slab_IsEnabled");
                model.EnvironmentSettings.Slab_IsExpanded = this.GetBoolValue(xml, "EnvironmentSettings", "Slab_IsExpanded");
                model.EnvironmentSettings.Slab_IsVisited = this.GetBoolValue(xml, "EnvironmentSettings", "Slab_IsVisited");
                model.EnvironmentSettings.Analysis_IsEnabled = this.GetBoolValue(xml, "EnvironmentSettings", "Analysis_IsEnabled");
                model.EnvironmentSettings.Analysis_IsExpanded = this.GetBoolValue(xml, "EnvironmentSettings", "Analysis_IsExpanded");
                model.EnvironmentSettings.IsVisited = this.GetBoolValue(xml, "EnvironmentSettings", "IsVisited");
                model.EnvironmentSettings.Report = this.GetBoolValue(xml, "EnvironmentSettings", "Report");
            }
        }

        /// <summary>
        /// Empty or whitespace values read as 0; any other text must parse as a double, using the
        /// invariant culture.
        /// </summary>
        public double GetDoubleValue(XElement root, string cat, string pro)
        {
            // For example, "2.5" gives 2.5, "" gives 0, and "2,5" throws FormatException, because
            // the invariant culture does not treat a comma as a decimal point.
            string value = GetStringValue(root, cat, pro);
            return string.IsNullOrWhiteSpace(value) ? 0 : double.Parse(value, CultureInfo.InvariantCulture);
        }
        /// <summary>
        /// Empty or whitespace values read as false; other text must be "true" or "false" in any
        /// case, as bool.Parse requires.
        /// </summary>
        public bool GetBoolValue(XElement root, string cat, string pro)
        {
            string value = GetStringValue(root, cat, pro);
            // bool.Parse ignores case and surrounding whitespace, so " True " gives true, while
            // "1" throws FormatException.
            return string.IsNullOrWhiteSpace(value) ? false : bool.Parse(value);
        }
        /// <summary>
        /// Empty or whitespace values read as 0; other text must be a plain integer.
        /// </summary>
        public int GetIntValue(XElement root, string cat, string pro)
        {
            string value = GetStringValue(root, cat, pro);
            // int.Parse here uses the current culture. "12" gives 12, while "1.0" throws
            // FormatException.
            return string.IsNullOrWhiteSpace(value) ? 0 : int.Parse(value);
        }
        /// <summary>
        /// Returns the value of the element at cat/pro under root. A missing element makes
        /// XPathSelectElement return null and this throws NullReferenceException, so every section
        /// and field read here must exist in the file. An element that is present but empty gives
        /// an empty string.
        /// </summary>
        public string GetStringValue(XElement root, string cat, string pro)
        {
            // For example, cat "SpanData" and pro "SpanLength1" give the path
            // "./SpanData/SpanLength1", starting from root's direct children. If several elements
            // match, the first is used, and Value joins all of its descendant text.
            return root.XPathSelectElement(string.Format("./{0}/{1}", cat, pro)).Value;
        }

        /// <summary>
        /// Construction load for files that never stored one. Eurocode is always 1.5. BS5950 takes
        /// the larger of 1.5 and 4.5 divided by the governing span, so spans of 3.0 or more give
        /// 1.5 and shorter spans give more, e.g. span 2.0 gives 2.25. Any other design code throws
        /// NotSupportedException, which aborts the whole load.
        /// </summary>
        private double GetConstuctionLoad(LorvaraTORVONIXModelData model)
        {
            // Under Eurocode the spans are not consulted.
            if(model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode) return 1.5;
            if(model.DesignCode == LorvaraTORVONIXDesignCode.BS5950)
            {
                // For double spans the longer of the two spans governs; every other span type uses
                // SpanLength1 only. A zero span divides 4.5 by zero, giving infinity, which
                // Math.Max then returns.
                double max = model.SpanData.SpanType == LorvaraTORVONIXSpanType.DOUBLESPAN ? Math.Max(model.SpanData.SpanLength1, model.SpanData.SpanLength2) : model.SpanData.SpanLength1;
                return Math.Max(1.5, 4.5/max);
            }
            // Reached for any design code other than Eurocode and BS5950. The exception leaves
            // Deserialize without returning a model.
            throw new NotSupportedException();
        }
    }

}
