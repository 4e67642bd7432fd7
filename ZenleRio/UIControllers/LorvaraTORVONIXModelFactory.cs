/*
 * Builds new model objects from the defaults held by the shared LorvaraTORVONIXResourceDefaults
 * instance, and resets groups of fields on an existing model back to those defaults. Each lookup
 * key is the name string that LorvaraReflectProUtil.GetProName yields for a selected member. Some
 * keys get a literal prefix such as "Profile", "Bar" or "Stud", or a prefix built by PreCode or
 * PreSlabDepth from values already on the model. Because of those prefixes, the order of
 * assignments matters: a field that feeds a prefix must be set before any lookup that uses it.
 * CreateModel fills a whole model through the Reset and GetDefault helpers, and callers can run
 * the same helpers alone to refresh only one group.
 */
using TORVONIXDataModel;
using TORVONIXDataResources;
using TORVONIXShared.DataStructure;
using Shared = TORVONIXShared;

namespace ZenleRio.UIControllers
{
    /// <summary>
    /// Holds no state, so every result depends only on the model passed in and on what the resource
    /// defaults return at the time of the call.
    /// </summary>
    public class LorvaraTORVONIXModelFactory
    {
        /// <summary>
        /// The arguments are stored first because later lookups read them back from the model;
        /// DesignCode, for one, feeds each PreCode prefix.
        /// </summary>
        public static LorvaraTORVONIXModelData CreateModel(string name, LorvaraTORVONIXCurVersion curVer, LorvaraTORVONIXLocale locale, LorvaraTORVONIXDesignCode designCode)
        {
            LorvaraTORVONIXModelData model = new LorvaraTORVONIXModelData();
            model.Name = name;
            model.CurVersion = curVer;
            model.Locale = locale;
            model.DesignCode = designCode;

            // Span values use unprefixed keys, so the same defaults apply under every design code;
            // numeric defaults are cast straight to the enum types where a field is an enum.
            model.SpanData.SpanType = (LorvaraTORVONIXSpanType)LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.SpanType)).Default.Value;
            model.SpanData.SpanLength1 = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.SpanLength1)).Default.Value;
            model.SpanData.SpanLength2 = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.SpanLength2)).Default.Value;
            model.SpanData.DeckPropWidth = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.DeckPropWidth)).Default.Value;
            model.SpanData.SupportWidth = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.SupportWidth)).Default.Value;
            model.SpanData.DeckProppingNumber = (LorvaraTORVONIXDeckProppingNumber)LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.DeckProppingNumber)).Default.Value;
            // Loading defaults are keyed on LorvaraCMFUDLLoadingData member names, not on the span
            // or design-settings types.
            model.UDLLoadingData.ImposedLoad = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ImposedLoad)).Default.Value;
            model.UDLLoadingData.CeilingServices = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.CeilingServices)).Default.Value;
            model.UDLLoadingData.Finishes = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.Finishes)).Default.Value;
            model.UDLLoadingData.Partitions = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.Partitions)).Default.Value;
            model.UDLLoadingData.ScreedDensity = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ScreedDensity)).Default.Value;
            model.UDLLoadingData.ScreedDepth = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ScreedDepth)).Default.Value;
            // Runs after the other loading fields are assigned, so GetMinConstLoad sees the model
            // as filled so far.
            ResetMinConstLoad(model);

            // Profile name and grade must be set before ResetSlabDetails, because
            // GetDefaultSlabDepth builds its key prefix from ProfileData.Name.
            model.ProfileData.Name = LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault("Profile" + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProfileData>(s => s.Name));
            model.ProfileData.Grade = LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault("Profile" + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProfileData>(s => s.Grade));
            model.ProfileData.Thk = GetDefaultProfileThk(model);
            // bool.Parse throws FormatException unless the stored text reads as true or false,
            // ignoring case and surrounding whitespace; the parsed bool then goes through an
            // explicit conversion defined on the target type.
            model.ProfileData.PermanentShuttering = (LorvaraTORVONIXPermanentShuttering)bool.Parse(LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProfileData>(s => s.PermanentShuttering)));
            // Fills concrete, continuity, reinforcement, bar, stud and depth values in a fixed
            // order; see ResetSlabDetails.
            ResetSlabDetails(model);

            // Building category comes from an unprefixed key, so it does not vary with the design
            // code.
            model.DesignSettings.BuildingCategory = (LorvaraTORVONIXBuildingCategory)LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.BuildingCategory)).Default.Value;
            ResetFireDesignMethod(model);

            // The fire resistance period default is unprefixed, unlike the fire design method set
            // just above it, which depends on DesignCode.
            model.DesignSettings.FireResistancePeriod = GetDefaultFireResistancePeriod(model);
            ResetProportionOfLiveLoad(model);
            ResetShearMethod(model);
            // The eight deflection limits and the frequency limit are read from unprefixed keys,
            // so they are the same under every design code.
            model.DesignSettings.Def_ConstructionStageAbsoluteLimit = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageAbsoluteLimit)).Default.Value;
            model.DesignSettings.Def_ConstructionStageNoPondingAbsoluteLimit = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageNoPondingAbsoluteLimit)).Default.Value;
            model.DesignSettings.Def_ConstructionStageLimit = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageLimit)).Default.Value;
            model.DesignSettings.Def_ConstructionStageNoPondingLimit = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageNoPondingLimit)).Default.Value;
            model.DesignSettings.Def_ImposedAbsoluteLimit = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ImposedAbsoluteLimit)).Default.Value;
            model.DesignSettings.Def_ImposedLimit = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ImposedLimit)).Default.Value;
            model.DesignSettings.Def_TotalAbsoluteLimit = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_TotalAbsoluteLimit)).Default.Value;
            model.DesignSettings.Def_TotalLimit = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_TotalLimit)).Default.Value;
            model.DesignSettings.NaturalFrqLimit = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.NaturalFrqLimit)).Default.Value;
            // Partial factors depend on DesignCode through PreCode; run RevisePartialFactor again
            // after the design code changes.
            RevisePartialFactor(model);
            // A new model starts with only the Details and GA flags enabled; GA starts collapsed
            // and every other section starts both disabled and collapsed.
            model.EnvironmentSettings.Details_IsExpanded = true;
            model.EnvironmentSettings.GA_IsEnabled = true;
            model.EnvironmentSettings.GA_IsExpanded = false;
            model.EnvironmentSettings.Loading_IsEnabled = false;
            model.EnvironmentSettings.Loading_IsExpanded = false;
            model.EnvironmentSettings.Profile_IsEnabled = false;
            model.EnvironmentSettings.Profile_IsExpanded = false;
            model.EnvironmentSettings.Slab_IsEnabled = false;
            model.EnvironmentSettings.Slab_IsExpanded = false;
            model.EnvironmentSettings.Analysis_IsEnabled = false;
            model.EnvironmentSettings.Analysis_IsExpanded = false;

            return model;
        }

        /// <summary>
        /// Writes a new minimum into the stored ConstLoad range and then sets the model's ConstLoad
        /// from that range, so the two stay in step.
        /// </summary>
        public static void ResetMinConstLoad(LorvaraTORVONIXModelData model)
        {
            // GetMinConstLoad is evaluated twice and its value is passed as both of the two values
            // after the key.
            LorvaraTORVONIXResourceDefaults.Instance.ResetMinConstLoad(Shared.LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ConstLoad), model.GetMinConstLoad(), model.GetMinConstLoad());
            // Reads Min, not Default, so ConstLoad ends up at the range minimum just written
            // rather than at a separate default.
            model.UDLLoadingData.ConstLoad = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ConstLoad)).Min.Value;
        }

        /// <summary>
        /// Relies on SlabData.ConcreteType already being set, since the prefix is built from both
        /// the design code and the concrete type.
        /// </summary>
        public static void ResetConDetails(LorvaraTORVONIXModelData model)
        {
            // With a different ConcreteType the prefix changes, so grade, modular ratio and
            // densities are all read from another set of keys.
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode, model.SlabData.ConcreteType);
            // The string default becomes a concrete grade through an explicit conversion defined
            // on LorvaraTORVONIXConcreteGrade.
            model.SlabData.ConcreteGrade = (LorvaraTORVONIXConcreteGrade)LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.ConcreteGrade));
            model.SlabData.ModularRatio = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.ModularRatio)).Default.Value;
            model.SlabData.WetDensity = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.WetDensity)).Default.Value;
            model.SlabData.DryDensity = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.DryDensity)).Default.Value;
        }

        /// <summary>
        /// Resets the reinforcement group. Only the mesh yield lookup uses the design-code prefix;
        /// mesh type, layer and cover keys are unprefixed.
        /// </summary>
        public static void ResetReinforcementDetails(LorvaraTORVONIXModelData model)
        {
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode);
            // Always yields PleaseSelect, so a reset leaves the reinforcement type for the user to
            // choose.
            model.ReinforcementData.ReinforcementType = GetDefaultReinforcementType(model);
            model.ReinforcementData.MeshType = (LorvaraTORVONIXMeshType)LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXReinforcementData>(s => s.MeshType));
            model.ReinforcementData.MeshLayer = (LorvaraTORVONIXMeshLayer)LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXReinforcementData>(s => s.MeshLayer)).Default.Value;
            model.ReinforcementData.MeshCover = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXReinforcementData>(s => s.MeshCover)).Default.Value;
            // The mesh yield is the only value in this group that changes with the design code.
            model.ReinforcementData.MeshYield = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXReinforcementData>(s => s.MeshYield)).Default.Value;
            // Fibre type is reset to PleaseSelect directly, not read from the resource defaults.
            model.ReinforcementData.FibreType = LorvaraTORVONIXFibreType.PleaseSelect;  
        }

        /// <summary>
        /// Sets slab, reinforcement, bar and stud data, then derives the slab depth from several of
        /// them, so the statements must stay in this order.
        /// </summary>
        public static void ResetSlabDetails(LorvaraTORVONIXModelData model)
        {
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode);
            // The concrete type must come first because ResetConDetails builds its prefix from it.
            model.SlabData.ConcreteType = (LorvaraTORVONIXConcreteType)LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.ConcreteType)).Default.Value;
            ResetConDetails(model);
            // Continuity is keyed on the design-code prefix but not on the concrete type.
            model.SlabData.Continuity = (LorvaraTORVONIXSlabContinuity)LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.Continuity)).Default.Value;
            // Sets ReinforcementData.ReinforcementType, which GetDefaultSlabDepth reads further
            // down.
            ResetReinforcementDetails(model);
            model.BarData.Diameter = GetDefaultBarDia(model);
            // Bar keys combine the design-code prefix, the literal "Bar" and the member name; the
            // axis distance key below has neither prefix.
            model.BarData.Yield = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + "Bar" + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXBarData>(s => s.Yield)).Default.Value;
            model.BarData.AxisDistance = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXBarData>(s => s.AxisDistance)).Default.Value;
            // Stud keys carry the literal prefix "Stud". The diameter must be set before the depth
            // lookup, which reads it.
            model.StutData.Diameter = (LorvaraTORVONIXStudDiameter)LorvaraTORVONIXResourceDefaults.Instance.FindRange("Stud" + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXStudData>(s => s.Diameter)).Default.Value;
            // The (int) cast drops any fractional part of the stored default, so 4.0 gives 4 and
            // 3.9 gives 3.
            model.StutData.Num = (int)LorvaraTORVONIXResourceDefaults.Instance.FindRange("Stud" + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXStudData>(s => s.Num)).Default.Value;    
            // Uses the same bool.Parse and explicit-conversion path as PermanentShuttering, with
            // the same FormatException on text that is not a boolean.
            model.StutData.StudAccount = (LorvaraTORVONIXAccountForStud)bool.Parse(LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXStudData>(s => s.StudAccount)));
            // Comes last because its prefix is built from the profile name, the stud diameter and
            // the reinforcement type, all of which are set above.
            model.SlabData.Depth = GetDefaultSlabDepth(model);
        }

        /// <summary>
        /// Recomputes only the fire design method from the current DesignCode; no other design
        /// setting changes.
        /// </summary>
        public static void ResetFireDesignMethod(LorvaraTORVONIXModelData model)
        {
            model.DesignSettings.FireDesignMethod = GetDefaultFireDesign(model);

        }

        /// <summary>
        /// Reads an unprefixed default, so the result does not depend on anything in the model.
        /// </summary>
        public static void ResetProportionOfLiveLoad(LorvaraTORVONIXModelData model)
        {
            model.DesignSettings.ProportionOfLiveLoad = LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.ProportionOfLiveLoad)).Default.Value;
        }

        /// <summary>
        /// Recomputes only the shear method from the current DesignCode.
        /// </summary>
        public static void ResetShearMethod(LorvaraTORVONIXModelData model)
        {
            model.DesignSettings.ShearDsignMethod = GetDefaultShearMethod(model);
        }

        /// <summary>
        /// Updates the fire, dead, superimposed dead and live factors together, all keyed on the
        /// current design-code prefix.
        /// </summary>
        public static void RevisePartialFactor(LorvaraTORVONIXModelData model)
        {
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode);

            model.DesignSettings.Psf_Fire = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Psf_Fire)).Default.Value;
            model.DesignSettings.Psf_Dead = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Psf_Dead)).Default.Value;
            model.DesignSettings.Psf_SDead = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Psf_SDead)).Default.Value;
            model.DesignSettings.Psf_Live = LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Psf_Live)).Default.Value;
        }

        #region Get Default
        /// <summary>
        /// Ignores the model and returns the PleaseSelect placeholder.
        /// </summary>
        public static LorvaraTORVONIXReinforcementType GetDefaultReinforcementType(LorvaraTORVONIXModelData model)
        {
            return LorvaraTORVONIXReinforcementType.PleaseSelect;    
        }

        /// <summary>
        /// Ignores the model and reads the "Profile"-prefixed thickness default.
        /// </summary>
        public static double GetDefaultProfileThk(LorvaraTORVONIXModelData model)
        {
            return LorvaraTORVONIXResourceDefaults.Instance.FindRange("Profile" + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProfileData>(s => s.Thk)).Default.Value;
        }

        /// <summary>
        /// The stored default is first truncated to an int, then passed to Convert together with
        /// the design code to produce the method.
        /// </summary>
        public static LorvaraTORVONIXFireDesignMethod GetDefaultFireDesign(LorvaraTORVONIXModelData model)
        {
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode);
            return LorvaraTORVONIXFireDesignMethod.Convert((int)LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.FireDesignMethod)).Default.Value, model.DesignCode);
        }

        /// <summary>
        /// Casts the prefixed default straight to the shear method type, unlike the fire method,
        /// which goes through Convert.
        /// </summary>
        public static LorvaraTORVONIXShearDesignMethod GetDefaultShearMethod(LorvaraTORVONIXModelData model)
        {
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode);
            return (LorvaraTORVONIXShearDesignMethod)LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.ShearDsignMethod)).Default.Value;
        }

        /// <summary>
        /// Unlike the other getters, this one also stores the grade in model.SlabData.ConcreteGrade
        /// before returning it; the assignment expression yields the value assigned.
        /// </summary>
        public static LorvaraTORVONIXConcreteGrade GetDefaultConcreteGrade(LorvaraTORVONIXModelData model)
        {
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode, model.SlabData.ConcreteType);
            // The lookup is the same one ResetConDetails makes, so it depends on the current
            // design code and concrete type.
            return model.SlabData.ConcreteGrade = (LorvaraTORVONIXConcreteGrade)LorvaraTORVONIXResourceDefaults.Instance.FindStringDefault(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.ConcreteGrade));
        }

        /// <summary>
        /// Ignores the model and reads the unprefixed period default.
        /// </summary>
        public static double GetDefaultFireResistancePeriod(LorvaraTORVONIXModelData model)
        {
            return LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.FireResistancePeriod)).Default.Value; 
        }

        /// <summary>
        /// The default depth depends on the chosen profile, stud diameter and reinforcement type;
        /// changing any of them can change the result.
        /// </summary>
        public static double GetDefaultSlabDepth(LorvaraTORVONIXModelData model)
        {
            // PreSlabDepth builds the prefix from those three values, and the "Depth" member name
            // is then appended to it.
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreSlabDepth(model.ProfileData.Name, model.StutData.Diameter, model.ReinforcementData.ReinforcementType);
            return LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.Depth)).Default.Value;
        }

        /// <summary>
        /// The key is the design-code prefix, then "Bar", then the member name, matching the yield
        /// key used in ResetSlabDetails.
        /// </summary>
        public static LorvaraTORVONIXBarDiameter GetDefaultBarDia(LorvaraTORVONIXModelData model)
        {
            string pre = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode);
            return (LorvaraTORVONIXBarDiameter)LorvaraTORVONIXResourceDefaults.Instance.FindRange(pre + "Bar" + Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXBarData>(s => s.Diameter)).Default.Value;
        }
        public static LorvaraTORVONIXBarDiameter GetDefaultBarDiaForBarFireMethod(LorvaraTORVONIXModelData model) //design fire with bar method, bar dia must not none.
        {
            // When the stored bar default is None the result is _8; any other default is returned
            // as is. GetDefaultBarDia runs twice, so the lookup is made twice.
            return GetDefaultBarDia(model) == LorvaraTORVONIXBarDiameter.None ? LorvaraTORVONIXBarDiameter._8 : GetDefaultBarDia(model);
        }

        /// <summary>
        /// Ignores the model; the unprefixed numeric default is cast to the dosage type.
        /// </summary>
        public static LorvaraTORVONIXFibreDosage GetDefaultFibreDosage(LorvaraTORVONIXModelData model)
        {
            return (LorvaraTORVONIXFibreDosage)LorvaraTORVONIXResourceDefaults.Instance.FindRange(Shared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXReinforcementData>(s => s.FibreDosage)).Default.Value;
        }
        #endregion
    }
}
