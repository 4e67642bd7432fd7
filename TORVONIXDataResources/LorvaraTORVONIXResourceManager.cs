/*
 * Holds deck profile, fire and fibre-type data in memory and supplies the fixed option lists a
 * design setup offers for each design code. The static Instance creates one manager when the type
 * is first used, and the constructor fills the static Keys map before calling LoadData. LoadData
 * reads grade keys from a scope file next to the assembly, parses the embedded profile XML into
 * instances filtered by those grades, and flattens the embedded fire data into floats. FindProfile
 * and the GetApplicablee... methods then query the loaded profile list, while the stream and
 * bitmap methods open named embedded resources on demand through
 * LorvaraTORVONIXSharedFun.GetResourceStream. Fibre types are loaded separately and kept in a
 * static cache after the first request.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using TORVONIXShared.DataStructure;
using System.IO;
using System.Xml.Linq;
using System.Globalization;
using System.Drawing;
using TORVONIXShared;

#region using
#endregion

namespace TORVONIXDataResources
{
    /// <summary>
    /// Represents a file based library for getting torvonix profile information and fire data.
    /// It provides method, which makes the access to a profile by name, grade and thickness.
    /// There is also a method which returns a stream to a fibre data file.
    /// </summary>
    public class LorvaraTORVONIXResourceManager : ILorvaraTORVONIXResourceManager
    {
        /// <summary>
        /// Flattened fire values from every FireData element, in document order. GetFireData
        /// returns copies of this list, so it is not changed after loading.
        /// </summary>
        private List<float> m_FireDataList;
        /// <summary>
        /// Profiles of both design codes, BS5950 entries first and then Eurocode entries. Finds
        /// return the first match in this order.
        /// </summary>
        private List<LorvaraTORVONIXProfileInstance> m_ProfileInstances;
        /// <summary>
        /// Created by a static field initializer, so the constructor and all loading run the first
        /// time the type is touched. If loading throws there, the error reaches callers as a
        /// TypeInitializationException.
        /// </summary>
        public static LorvaraTORVONIXResourceManager Instance = new LorvaraTORVONIXResourceManager();
        /// <summary>
        /// Grade names such as "S350" that are allowed into the profile list. The field is static,
        /// so every constructed manager replaces it for all instances.
        /// </summary>
        static List<string> m_GradeKeys;
        /// <summary>
        /// Key strings matched against whole lines of the scope file. Keys maps each one to the
        /// grade name added to m_GradeKeys.
        /// </summary>
        const string S350 = "D8EB3B52-6FED-4A1F-87FA-1CADB4FFADA6";
        const string S450 = "25AFF0E0-C712-43B7-9D0A-B4797F1A7077";
        const string S500 = "0ABBCDB6-1D64-4C22-BF01-7AFB88348B7F";

        /// <summary>
        /// Static, but assigned in the instance constructor. It must be filled before LoadGradeKeys
        /// runs, because that method indexes it.
        /// </summary>
        static Dictionary<string, string> Keys;

        /// <summary>
        /// Resource names in "assembly;component/path" form, passed unchanged to
        /// LorvaraTORVONIXSharedFun.GetResourceStream.
        /// </summary>
        private string torvonixProfileDataFile = "TORVONIXDataResources;component/Data/TORVONIXProfileData.xml";
        private string torvonixFireDataFile = "TORVONIXDataResources;component/Data/TORVONIXFireData.xml";
        /// <summary>
        /// A plain file name rather than a resource. LoadGradeKeys looks for it in the directory of
        /// this assembly.
        /// </summary>
        private string torvonixGradekeyFile = "scope.txt";
        /// <summary>
        /// Declared const, which makes it static, so the static LoadFibreTypeData can use it
        /// without an instance.
        /// </summary>
        private const string torvonixFibreTypeFile = "TORVONIXDataResources;component/Data/TORVONIXFibreTypes.xml";


        /// <summary>
        /// Initializes a new instance of the <see cref="LorvaraTORVONIXResourceManager"/> class.
        /// </summary>
        public LorvaraTORVONIXResourceManager()
        {
            // Filled first because LoadData, through LoadGradeKeys, looks up Keys[S350] and tests
            // scope-file lines against these keys.
            Keys = new Dictionary<string, string> {
                {S350, "S350"},
                {S450, "S450"},
                {S500, "S500"}
            };
            // Runs every load step in the constructor, so a missing resource or a malformed
            // attribute makes construction throw.
            LoadData();
        }

        /// <summary>
        /// Loads all embedded resources to this instance
        /// </summary>
        public void LoadData()
        {
            // Must run before LoadProfileInstances, because the grade filter at the end of that
            // method reads m_GradeKeys.
            m_GradeKeys = LoadGradeKeys(torvonixGradekeyFile);
            m_ProfileInstances = LoadProfileInstances(torvonixProfileDataFile);
            m_FireDataList = LoadFireData(torvonixFireDataFile);
        }

        /// <summary>
        /// Gets the DXF stream.
        /// </summary>
        /// <param name="profileDepth">The profile depth.</param>
        /// <returns></returns>
        public Stream GetDxfStream(string profileDepth)
        {
            // The depth is inserted as given. For example, "60" opens the resource ending in
            // "ShapeMetFloor60.txt".
            string resString = string.Format("TORVONIXDataResources;component/Data/ShapeMetFloor{0}.txt", profileDepth);
            return LorvaraTORVONIXSharedFun.GetResourceStream(resString);
        }

        /// <summary>
        /// Returns a stream for accesing the fibre file
        /// </summary>
        /// <param name="profileName">The profile name of the desied profile</param>
        /// <param name="FibreDosage">The fibre dosage </param>
        /// <returns></returns>
        public Stream GetFibreStream(string profileName, double FibreDosage)
        {
            // String.Format without a culture formats the dosage in the current culture. A dosage
            // of 30 gives "(30kg)", but 27.5 in a culture that uses a decimal comma gives
            // "(27,5kg)". The name part comes from GetTrimmedProfile, not from the raw profile
            // name.
            string resString = String.Format("TORVONIXDataResources;component/Data/{0} ({1}kg).txt", LorvaraTORVONIXResHelper.GetTrimmedProfile(profileName), FibreDosage);
            return LorvaraTORVONIXSharedFun.GetResourceStream(resString);
        }

        /// <summary>
        /// Gets the fire data.
        /// </summary>
        /// <returns></returns>
        public List<float> GetFireData()
        {
            // Returns a new list with the same values, so callers can add or remove items without
            // changing the loaded data.
            List<float> resData = new List<float>(m_FireDataList);
            return resData;
        }

        /// <summary>
        /// Returns an instance of a profile whitin the resources that matches name, grade and thickness
        /// </summary>
        /// <param name="name">The profile name</param>
        /// <param name="grade">A string containing the grade value or an index deviating the grade</param>
        /// <param name="gauge">The thickness of the desired decking element</param>
        /// <returns></returns>
        public virtual LorvaraTORVONIXProfileInstance FindProfile(string name, string grade, double gauge, LorvaraTORVONIXDesignCode designCode)
        {
            // List.Find returns null when nothing matches. Every field is compared exactly,
            // including a case-sensitive name and a double equality on gauge, so a gauge produced
            // by arithmetic can miss a stored value that differs only in the last bits.
            return m_ProfileInstances.Find(pi => pi.DesignCode == designCode && pi.ProductName == name
                                        && pi.Grade == grade
                                        && pi.Thk == gauge);
        }

        /// <summary>
        /// Gets the TORVONIX Logo image.
        /// </summary>
        /// <returns></returns>
        public static Bitmap TORVONIX_Logo3()
        {
            string resString = "TORVONIXStyle;component/images/TORVONIX_Logo3.gif";
            // The resource comes from the TORVONIXStyle assembly. The stream is handed to the
            // Bitmap and not disposed here, because a GDI+ Bitmap created from a stream needs that
            // stream for as long as the bitmap exists.
            return new Bitmap(LorvaraTORVONIXSharedFun.GetResourceStream(resString));
        }

        /// <summary>
        /// Loads the report logo from the TORVONIXStyle assembly in the same way as TORVONIX_Logo3,
        /// returning a new Bitmap on each call.
        /// </summary>
        public static Bitmap LORVARA_ReportLogo()
        {
            string resString = "TORVONIXStyle;component/images/LORVARA_ReportLogo.gif";
            return new Bitmap(LorvaraTORVONIXSharedFun.GetResourceStream(resString));
        }

        /// <summary>
        /// Returns the applicable design codes.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXDesignCode[] GetApplicableDesignCodes()
        {
            // Each call builds a new array, so callers may change the result without affecting
            // later calls. The list methods below follow the same pattern.
            return new LorvaraTORVONIXDesignCode[] {
                                           LorvaraTORVONIXDesignCode.BS5950,
                                           LorvaraTORVONIXDesignCode.Eurocode,
            };
        }

        /// <summary>
        /// Returns the applicable locales.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXLocale[] GetApplicableLocales()
        {
            // Only one locale is offered.
            return new LorvaraTORVONIXLocale[] {
                                          LorvaraTORVONIXLocale.UK,
            };
        }

        /// <summary>
        /// Returns the applicable span types.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXSpanType[] GetApplicableeSpanTypes()
        {
            // The order here is the order callers receive: double span, multi span, then single
            // span.
            return new LorvaraTORVONIXSpanType[] {
                                            LorvaraTORVONIXSpanType.DOUBLESPAN,
                                            LorvaraTORVONIXSpanType.MULTISPAN,
                                            LorvaraTORVONIXSpanType.SINGLESPAN
            };
        }

        /// <summary>
        /// Gets the applicable numbers of temporary propping.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXDeckProppingNumber[] GetApplicableeDeckProppings()
        {
            // Covers no props, one prop and two props.
            return new LorvaraTORVONIXDeckProppingNumber[] {
                                             LorvaraTORVONIXDeckProppingNumber.NOPROPS,
                                             LorvaraTORVONIXDeckProppingNumber.ONEPROPS,
                                             LorvaraTORVONIXDeckProppingNumber.TWOPROPS
            };
        }

        /// <summary>
        /// Returns the applicable concrete types.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXConcreteType[] GetApplicableeConcreteTypes()
        {
            // These two values are the only concrete types that GetApplicableeConcreteGrades
            // accepts without throwing.
            return new LorvaraTORVONIXConcreteType[] {
                                                   LorvaraTORVONIXConcreteType.NWC,
                                                   LorvaraTORVONIXConcreteType.LWC
            };
        }

        /// <summary>
        /// Returns the applicable concrete grades for a givien design code and concrete type.
        /// </summary>
        /// <param name="code">The code.</param>
        /// <param name="conType">Type of the con.</param>
        /// <returns></returns>
        /// <exception cref="System.NotSupportedException"></exception>
        public LorvaraTORVONIXConcreteGrade[] GetApplicableeConcreteGrades(LorvaraTORVONIXDesignCode code, LorvaraTORVONIXConcreteType conType)
        {
            // Grade lists come from LorvaraTORVONIXConcreteGrade, chosen by concrete type and then
            // filtered there by design code.
            if (conType == LorvaraTORVONIXConcreteType.NWC)
            {
                return LorvaraTORVONIXConcreteGrade.GetNWCGrades(code);
            }
            else if (conType == LorvaraTORVONIXConcreteType.LWC)
            {
                return LorvaraTORVONIXConcreteGrade.GetLWCGrades(code);
            }
            else
            {
                // Reached for any concrete type other than NWC and LWC, for example an
                // out-of-range enum value cast from an int.
                throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Gets the applicable reinforcement types.
        /// </summary>
        /// <param name="code">The code.</param>
        /// <param name="grade">The grade.</param>
        /// <returns></returns>
        public LorvaraTORVONIXReinforcementType[] GetApplicableReinforcementTypes(LorvaraTORVONIXDesignCode code, string grade)
        {
            // The code is tested before the grade is parsed, so Eurocode never parses the grade.
            // For BS5950, "500" gives Mesh only and "350" gives Mesh and Fibre. A non-numeric
            // grade throws FormatException, and double.Parse uses the current culture here.
            if (code == LorvaraTORVONIXDesignCode.BS5950 && double.Parse(grade) != 500)
            { return new LorvaraTORVONIXReinforcementType[] { LorvaraTORVONIXReinforcementType.Mesh, LorvaraTORVONIXReinforcementType.Fibre }; }
            else if (code == LorvaraTORVONIXDesignCode.Eurocode)
            { return new LorvaraTORVONIXReinforcementType[] { LorvaraTORVONIXReinforcementType.Mesh, LorvaraTORVONIXReinforcementType.Fibre }; }
            else
            { return new LorvaraTORVONIXReinforcementType[] { LorvaraTORVONIXReinforcementType.Mesh }; }
        }

        /// <summary>
        /// Returns the applicable shear design methods.
        /// </summary>
        /// <param name="code">The code.</param>
        /// <returns></returns>
        public LorvaraTORVONIXShearDesignMethod[] GetApplicableShearDsignMethods(LorvaraTORVONIXDesignCode code)
        {
            // BS5950 offers only mk. Every other code, including Eurocode, also gets
            // PartialInteraction.
            if (code == LorvaraTORVONIXDesignCode.BS5950)
            {
                return new LorvaraTORVONIXShearDesignMethod[] {
                                                           LorvaraTORVONIXShearDesignMethod.mk
                };
            }
            else
            {
                return new LorvaraTORVONIXShearDesignMethod[] {
                                                             LorvaraTORVONIXShearDesignMethod.mk,
                                                             LorvaraTORVONIXShearDesignMethod.PartialInteraction
                };
            }
        }

        /// <summary>
        /// Gets the applicable fire design methods.
        /// </summary>
        /// <param name="code">The code.</param>
        /// <returns></returns>
        /// <exception cref="System.NotSupportedException"></exception>
        public LorvaraTORVONIXFireDesignMethod[] GetApplicableFireDesignMethods(LorvaraTORVONIXDesignCode code, LorvaraTORVONIXReinforcementType reinforcementType)
        {
            // For BS5950, fibre reinforcement allows only FireEngineering, while any other
            // reinforcement type also allows Simple.
            if (code == LorvaraTORVONIXDesignCode.BS5950)
            {
                if (reinforcementType == LorvaraTORVONIXReinforcementType.Fibre)
                {
                    return new LorvaraTORVONIXFireDesignMethod[] { LorvaraTORVONIXFireDesignMethod.FireEngineering };
                }
                else
                {
                    return new LorvaraTORVONIXFireDesignMethod[] {LorvaraTORVONIXFireDesignMethod.Simple, LorvaraTORVONIXFireDesignMethod.FireEngineering };
                }
            }
            // For Eurocode, fibre reinforcement allows FibreBar, while any other reinforcement
            // type allows MeshDeck and Bar.
            if (code == LorvaraTORVONIXDesignCode.Eurocode)
            {
                if (reinforcementType == LorvaraTORVONIXReinforcementType.Fibre)
                {
                    return new LorvaraTORVONIXFireDesignMethod[] { LorvaraTORVONIXFireDesignMethod.FibreBar };
                }
                else
                {
                    return new LorvaraTORVONIXFireDesignMethod[] { LorvaraTORVONIXFireDesignMethod.MeshDeck, LorvaraTORVONIXFireDesignMethod.Bar };
                }
            }
            // Any design code other than BS5950 and Eurocode throws, whatever the reinforcement
            // type.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns the applicable mesh layers.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXMeshLayer[] GetApplicableMeshLayers()
        {
            // The same two layers are offered regardless of code or reinforcement.
            return new LorvaraTORVONIXMeshLayer[] { LorvaraTORVONIXMeshLayer.Single, LorvaraTORVONIXMeshLayer.Double };
        }

        /// <summary>
        /// Gets the applicable mesh types.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXMeshType[] GetApplicableMeshTypes()
        {
            // Mesh types are offered in ascending order of their names: A142, A193, A252, A393.
            return new LorvaraTORVONIXMeshType[] {
                                            LorvaraTORVONIXMeshType.A142,
                                            LorvaraTORVONIXMeshType.A193,
                                            LorvaraTORVONIXMeshType.A252,
                                            LorvaraTORVONIXMeshType.A393,

            };
        }

        /// <summary>
        /// Returns the applicable fibre dosages.
        /// </summary>
        /// <param name="code">The code.</param>
        /// <returns></returns>
        public LorvaraTORVONIXFibreDosage[] GetApplicableFibreDosages(LorvaraTORVONIXDesignCode code)
        {
            // Both branches return the same three dosages, 25, 30 and 35, so every design code
            // gets the same list.
            if (code == LorvaraTORVONIXDesignCode.BS5950)
            {
                return new LorvaraTORVONIXFibreDosage[] {         LorvaraTORVONIXFibreDosage._25,
                                                    LorvaraTORVONIXFibreDosage._30,
                                                    LorvaraTORVONIXFibreDosage._35
                };
            }
            else
            {
                return new LorvaraTORVONIXFibreDosage[] {        LorvaraTORVONIXFibreDosage._25,
                                                    LorvaraTORVONIXFibreDosage._30,
                                                    LorvaraTORVONIXFibreDosage._35
                };
            }
            
        }

        /// <summary>
        /// Returns the applicable stud diameters.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXStudDiameter[] GetApplicableStudDiameters()
        {
            // None comes first, followed by 16 and 19.
            return new LorvaraTORVONIXStudDiameter[] {
                                                               LorvaraTORVONIXStudDiameter.None,
                                                               LorvaraTORVONIXStudDiameter._16,
                                                               LorvaraTORVONIXStudDiameter._19,
            };
        }

        /// <summary>
        /// Returns the applicable slab continuity types.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXSlabContinuity[] GetApplicableSlabContinuiyTypes()
        {
            // Offers single, end and internal spans, in that order.
            return new LorvaraTORVONIXSlabContinuity[] {
                                                    LorvaraTORVONIXSlabContinuity.SINGLESPAN,
                                                    LorvaraTORVONIXSlabContinuity.ENDSPAN,
                                                    LorvaraTORVONIXSlabContinuity.INTERNALSPAN
            };
        }

        /// <summary>
        /// Returns the applicable account-for-stud options.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXAccountForStud[] GetApplicableAccountForStudOptions()
        {
            // No comes before Yes.
            return new LorvaraTORVONIXAccountForStud[] {
                                                    LorvaraTORVONIXAccountForStud.No,
                                                    LorvaraTORVONIXAccountForStud.Yes
            };
        }

        /// <summary>
        /// Returns the applicable permanent shuttering options.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXPermanentShuttering[] GetApplicableLorvaraTORVONIXPermanentShutteringOptions()
        {
            // No comes before Yes, as with the stud option.
            return new LorvaraTORVONIXPermanentShuttering[] {
                                                    LorvaraTORVONIXPermanentShuttering.No,
                                                    LorvaraTORVONIXPermanentShuttering.Yes
            };
        }

        /// <summary>
        /// Returns the applicable building categories.
        /// </summary>
        /// <returns></returns>
        public LorvaraTORVONIXBuildingCategory[] GetApplicableBuildingCategories()
        {
            // Five building categories, always in this order.
            return new LorvaraTORVONIXBuildingCategory[] { LorvaraTORVONIXBuildingCategory.Residential, LorvaraTORVONIXBuildingCategory.Office, LorvaraTORVONIXBuildingCategory.Congregation, LorvaraTORVONIXBuildingCategory.Shopping, LorvaraTORVONIXBuildingCategory.Storage };
        }

        /// <summary>
        /// Returns the applicable profiles for a given design code.
        /// </summary>
        /// <param name="code">The code.</param>
        /// <returns></returns>
        public string[] GetApplicableeProfiles(LorvaraTORVONIXDesignCode code)
        {
            // Collects the product name of every loaded profile with the given code. One name
            // appears once for each grade and thickness, so duplicates are expected before
            // Distinct.
            List<string> res = new List<string>();

            foreach (LorvaraTORVONIXProfileInstance pi in m_ProfileInstances)
            {
                if (pi.DesignCode == code)
                {
                    res.Add(pi.ProductName);
                }
            }

            // Distinct uses exact, case-sensitive string comparison. For example, three rows of
            // one product reduce to one name.
            return res.Distinct().ToArray();
        }

        /// <summary>
        /// Returns the applicable profile thickness values for a given design code, profile name and grade.
        /// </summary>
        /// <param name="code">The code.</param>
        /// <param name="profilename">Name of the profile.</param>
        /// <param name="grade">The grade.</param>
        /// <returns></returns>
        public double[] GetApplicableeProfileThks(LorvaraTORVONIXDesignCode code, string profilename, string grade)
        {
            // Only profiles matching code, name and grade exactly contribute a thickness, so an
            // unknown name or grade gives an empty array.
            List<double> res = new List<double>();

            foreach (LorvaraTORVONIXProfileInstance pi in m_ProfileInstances)
            {
                if (pi.DesignCode == code && pi.ProductName == profilename && pi.Grade == grade)
                {
                    res.Add(pi.Thk);
                }
            }

            // Thicknesses are compared as doubles, so only exactly equal values merge.
            return res.Distinct().ToArray();
        }

        /// <summary>
        /// Returns the applicable profile grades for a given design code and profile name.
        /// </summary>
        /// <param name="code">The code.</param>
        /// <param name="profilename">Name of the profile.</param>
        /// <returns></returns>
        public string[] GetApplicableeProfileGrades(LorvaraTORVONIXDesignCode code, string profilename)
        {
            // Grades are those left after the scope-file filter in LoadProfileInstances, so a
            // grade missing from m_GradeKeys never appears here.
            List<string> res = new List<string>();

            foreach (LorvaraTORVONIXProfileInstance pi in m_ProfileInstances)
            {
                if (pi.DesignCode == code && pi.ProductName == profilename)
                {
                    res.Add(pi.Grade);
                }
            }

            // Each grade appears once, even when the profile has several thicknesses in that
            // grade.
            return res.Distinct().ToArray();
        }

        /// <summary>
        /// Returns the applicable fire resistance periods for a given design code.
        /// </summary>
        /// <param name="designCode">The design code.</param>
        /// <param name="fireDesignMethod">The fire design method.</param>
        /// <param name="reinforcementType">Type of the reinforcement.</param>
        /// <returns></returns>
        public double[] GetApplicableireResistancePeriods(LorvaraTORVONIXDesignCode designCode, LorvaraTORVONIXFireDesignMethod fireDesignMethod, LorvaraTORVONIXReinforcementType reinforcementType)
        {
            // Only BS5950 with FireEngineering and Mesh extends the list to 180 and 240. Every
            // other combination, including unknown codes, gets 30 to 120.
            if (designCode == LorvaraTORVONIXDesignCode.BS5950 && fireDesignMethod == LorvaraTORVONIXFireDesignMethod.FireEngineering && reinforcementType == LorvaraTORVONIXReinforcementType.Mesh)
            {
                // These are the six periods offered for that combination.
                return new double[] { 30, 60, 90, 120, 180, 240 };
            }
            else
            {
                // These are the four periods offered for every other combination.
                return new double[] { 30, 60, 90, 120 };
            }

        }

        /// <summary>
        /// Returns the applicable bar diameters.
        /// </summary>
        /// <param name="designCode">The design code.</param>
        /// <param name="reinforcementType">Type of the reinforcement.</param>
        /// <returns></returns>
        public LorvaraTORVONIXBarDiameter[] GetApplicableBarDiameters(LorvaraTORVONIXDesignCode designCode, LorvaraTORVONIXReinforcementType reinforcementType)
        {
            // The list is the same whatever design code and reinforcement type are passed.
            List<LorvaraTORVONIXBarDiameter> diameters;

            { diameters = new List<LorvaraTORVONIXBarDiameter>(new LorvaraTORVONIXBarDiameter[] { LorvaraTORVONIXBarDiameter.None, LorvaraTORVONIXBarDiameter._6, LorvaraTORVONIXBarDiameter._8,LorvaraTORVONIXBarDiameter._10, LorvaraTORVONIXBarDiameter._12, LorvaraTORVONIXBarDiameter._16, LorvaraTORVONIXBarDiameter._20, LorvaraTORVONIXBarDiameter._25, LorvaraTORVONIXBarDiameter._32 }); }

            // Each call returns a new array, with None first and then the diameters from 6 to 32
            // in ascending order.
            return diameters.ToArray();
        }


        /// <summary>
        /// Unlike the interface FindProfile, this overload takes the code first and the grade last.
        /// It compares the name without regard to case, so "abc" matches a stored "ABC", and it
        /// throws NotSupportedException instead of returning null when nothing matches.
        /// </summary>
        public LorvaraTORVONIXProfileInstance FindProfile(LorvaraTORVONIXDesignCode code, string profilename, double thk, string grade)
        {
            //Get the profile
            foreach (LorvaraTORVONIXProfileInstance p in this.m_ProfileInstances)
            { if (p.DesignCode == code && p.ProductName.ToLower() == profilename.ToLower() && p.Thk == thk && p.Grade == grade) { return p; } }

            //No profile found.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Null until the first call to LoadFibreTypeData, then holds the list that every later
        /// call returns.
        /// </summary>
        private static List<LorvaraTORVONIXFibreType> m_FibreTypes;

        /// <summary>
        /// Loads the fibre types, one per FibreType element of the fibre type data file, once: every
        /// caller shares the same objects, so a calculation's fibre type is an item of the lists shown.
        /// </summary>
        public static List<LorvaraTORVONIXFibreType> LoadFibreTypeData()
        {
            // A cached list is returned as is, without reloading. Changes a caller makes to it are
            // seen by every other caller.
            if (m_FibreTypes != null) return m_FibreTypes;
            var res = new List<LorvaraTORVONIXFibreType>();
            // Descendants finds FibreType elements at any depth, in document order, so the list
            // keeps the file's order.
            foreach (var x in XDocument.Load(LorvaraTORVONIXSharedFun.GetResourceStream(torvonixFibreTypeFile)).Descendants("FibreType"))
            {
                // A missing attribute makes .Value throw NullReferenceException, and a non-numeric
                // value throws FormatException. The six coefficients are parsed with the invariant
                // culture, while ID uses int.Parse in the current culture.
                res.Add(new LorvaraTORVONIXFibreType(int.Parse(x.Attribute("ID").Value), x.Attribute("FibreTypeName").Value,
                    double.Parse(x.Attribute("c1").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("g1").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("m1").Value, CultureInfo.InvariantCulture),
                    double.Parse(x.Attribute("c4").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("g4").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("m4").Value, CultureInfo.InvariantCulture),
                    x.Attribute("AssociatedSynFibreName").Value, x.Attribute("AssociatedSynFibreDosage").Value));
            }
            // The assignment expression stores the list and returns it in one step. If parsing
            // failed before this point, the cache stays null and the next call tries again.
            return m_FibreTypes = res;
        }

        #region Privates for resource loading
        /// <summary>
        /// Loads an list of fires data from a resource based on the given filename.
        /// </summary>
        /// <param name="repositoryDataFile">The filename.</param>
        /// <returns></returns>
        private static List<float> LoadFireData(string repositoryDataFile)
        {
            // Each FireData element contributes its full text value, including the text of any
            // child elements.
            var ds = from fireData in
                         XDocument.Load(LorvaraTORVONIXSharedFun.GetResourceStream(repositoryDataFile)).Descendants("FireData")
                     select new { FireData = fireData.Value };

            // Values from all elements go into one flat list. For example, "1.5,2" followed by "3"
            // gives 1.5, 2 and 3.
            var res = new List<float>();
            foreach (var d in ds)
            {
                // The text is split only on commas. Spaces or line breaks around a value are
                // accepted by float.Parse's default number style.
                var vs = d.FireData.Split(',');
                for (int j = 0, to = vs.Length; j < to; j++)
                {
                    // float.Parse uses the invariant culture, so a decimal point in the data is read
                    // the same on every machine. Empty entries, such as one left by a
                    // trailing comma, throw here.
                    res.Add(float.Parse(vs[j], CultureInfo.InvariantCulture));
                }
            }

            // An empty list results when the file has no FireData elements.
            return res;
        }

        /// <summary>
        /// Loads the grade keys.
        /// </summary>
        /// <returns></returns>
        private static List<string> LoadGradeKeys(string filename)
        {
            // The list always starts with the S350 grade name, so S350 profiles pass the grade
            // filter even without a scope file.
            List<string> resList = new List<string>();
            // Keys must already be filled, otherwise this lookup throws before the try block is
            // reached.
            resList.Add(Keys[S350]);

            // Any failure while locating or reading the scope file is swallowed. The result is
            // then S350 plus whatever grades were added before the failure.
            try
            {
                //Get the path where the dll modul lies.
                String codeBase = Assembly.GetAssembly(typeof(LorvaraTORVONIXResourceManager)).Location;
                // Builds the path to the scope file in the directory of this assembly, using a
                // backslash separator.
                string currentFile = Path.GetDirectoryName(codeBase) + @"\" + filename;

                // Without the file, only S350 is returned.
                if (File.Exists(currentFile))
                {
                    using (StreamReader keyStream = new StreamReader(currentFile))
                    {
                        while (!keyStream.EndOfStream)
                        {
                            string value = keyStream.ReadLine();
                            // A line must equal a key exactly, with no trimming, to add its grade.
                            // Unknown lines are skipped, and a repeated key adds its grade again.
                            if (Keys.ContainsKey(value))
                                resList.Add(Keys[value]);
                        }
                    }
                }
            }
            catch { }

            // The returned list may contain duplicates. That does no harm, because it is used only
            // with Any.
            return resList;
        }

        /// <summary>
        /// Loads the profile instances from a resource based on the given filename.
        /// </summary>
        /// <param name="repositoryDataFile">The filename. A string.</param>
        /// <returns></returns>
        private static List<LorvaraTORVONIXProfileInstance> LoadProfileInstances(String repositoryDataFile)
        {
            // Loads the whole profile document at once. The BS5950_SectionProperties and
            // Eurocode_SectionProperties elements must both exist, otherwise Elements() is called
            // on null and loading fails.
            XElement result = XElement.Load(LorvaraTORVONIXSharedFun.GetResourceStream(repositoryDataFile));
            var res = new List<LorvaraTORVONIXProfileInstance>();
            #region BS
            // Every child element becomes one BS5950 profile, whatever its element name.
            foreach (var x in result.Element("BS5950_SectionProperties").Elements())
            {
                // BS5950 rows pass 0.0 where Eurocode reads deck_TauuRd, read iem_flag,
                // fire_prdmax and deck_FibreDataRefYield, and pass six zeros at the end. A missing
                // attribute throws NullReferenceException, and numbers are parsed with the
                // invariant culture.
                LorvaraTORVONIXProfileInstance newProfile = new LorvaraTORVONIXProfileInstance(LorvaraTORVONIXDesignCode.BS5950, x.Attribute("Name").Value, x.Attribute("Grade").Value, double.Parse(x.Attribute("Thk").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_h").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_wtr").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_wcr").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_st").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_tn").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_t").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_ap").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_wt").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_yp").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Ix").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Ixh").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_MrP").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_MrN").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Mr").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Kr").Value, CultureInfo.InvariantCulture), 0.0,
                                                                                 double.Parse(x.Attribute("pdlim").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Pw").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_WCC").Value, CultureInfo.InvariantCulture), bool.Parse(x.Attribute("iem_flag").Value),
                                                                                 double.Parse(x.Attribute("deck_EIhog_k").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_EIhog_m").Value, CultureInfo.InvariantCulture), int.Parse(x.Attribute("typeofdeck").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("fire_prdmax").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_FibreDataRefYield").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_py").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("Vdove").Value, CultureInfo.InvariantCulture), 0, 0, 0, 0, 0, 0);
                // BS5950 profiles are added first, so they come before Eurocode ones in
                // m_ProfileInstances.
                res.Add(newProfile);
            }
            #endregion
            #region EC
            // Every child element becomes one Eurocode profile.
            foreach (var x in result.Element("Eurocode_SectionProperties").Elements())
            {
                // Eurocode rows read deck_TauuRd, pass false for the flag that BS5950 reads from
                // iem_flag, and pass zeros for the two fire values. They also read deck_radius,
                // deck_MfRd, deck_MplRd, deck_PNA, deck_Ape and webcrushUF.
                LorvaraTORVONIXProfileInstance newProfile = new LorvaraTORVONIXProfileInstance(LorvaraTORVONIXDesignCode.Eurocode, x.Attribute("Name").Value, x.Attribute("Grade").Value, double.Parse(x.Attribute("Thk").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_h").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_wtr").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_wcr").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_st").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_tn").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_t").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_ap").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_wt").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_yp").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Ix").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Ixh").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_MrP").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_MrN").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Mr").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Kr").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_TauuRd").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("pdlim").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Pw").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_WCC").Value, CultureInfo.InvariantCulture),
                                                                                 false, double.Parse(x.Attribute("deck_EIhog_k").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_EIhog_m").Value, CultureInfo.InvariantCulture), int.Parse(x.Attribute("typeofdeck").Value, CultureInfo.InvariantCulture), 0,
                                                                                 0.0, double.Parse(x.Attribute("deck_py").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("Vdove").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_radius").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_MfRd").Value, CultureInfo.InvariantCulture),
                                                                                 double.Parse(x.Attribute("deck_MplRd").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_PNA").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("deck_Ape").Value, CultureInfo.InvariantCulture), double.Parse(x.Attribute("webcrushUF").Value, CultureInfo.InvariantCulture));
                // Eurocode profiles are added after all BS5950 profiles.
                res.Add(newProfile);
            }
            #endregion

            #region Profile filtering

            // Remove ComFlor profiles.
            foreach (LorvaraTORVONIXProfileInstance p in res.Where(p => p.ProductName.Contains("ComFlor")).ToList())
            {
                // The matches are copied with ToList first, because removing items from a list
                // while enumerating it directly would throw. The name match is a case-sensitive
                // substring test.
                res.Remove(p);
            }

            // Enforce grade usage.
            res = res.Where(x => m_GradeKeys.Any(y => y.Contains(x.Grade))).ToList();
            #endregion

            // The grade filter keeps a profile when some grade name contains its Grade as a
            // substring. For example, a Grade of "450" is kept only if the scope file added
            // "S450", since S350 is always present but does not contain "450".
            return res;
        }
        #endregion


    }
}
