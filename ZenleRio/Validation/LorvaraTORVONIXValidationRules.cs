/*
 * Checks a composite slab model for input problems and returns validation messages tagged with the
 * model name and a source tab such as "Slab", "Loading" or "Reinforcement". Validate_Limits runs
 * the range checks. Each numeric input is paired with a string key built from a property name,
 * sometimes with a design-code, concrete, profile or load-type prefix. That key fetches a range
 * from the shared resource defaults, and three helpers compare the value with its typical, minimum
 * and maximum bounds. The other public methods apply fixed engineering rules for mesh cover, mesh
 * area, fire insulation, fire design method and overlapping additional loads. Each of these
 * returns its first failing check, or null. The message templates are only read: CreateMessage
 * formats a fresh copy for every message.
 */
using TORVONIXDataModel;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using TORVONIXDataResources;
using System;
using System.Linq;
using System.Collections.Generic;

namespace ZenleRio.Validation
{
    /// <summary>
    /// Keeps no per-call state; the only instance fields are the read-only message templates, so
    /// one object can serve every model.
    /// </summary>
    public class LorvaraTORVONIXValidationRules
    {
        /// <summary>
        /// Shared instance; each check reads only its arguments, the resource singletons and the
        /// templates, so any instance gives the same results.
        /// </summary>
        public static LorvaraTORVONIXValidationRules Instance = new LorvaraTORVONIXValidationRules();

        /// <summary>
        /// Returns every range-check result in one array. Each Validate_RangeLimits call adds
        /// exactly three entries, one per bound helper, and an entry is null where that bound
        /// passes. Callers must therefore skip nulls and not read the array length as the number of
        /// problems.
        /// </summary>
        public LorvaraTORVONIXValidationMessage[] Validate_Limits(LorvaraTORVONIXModelData model)
        {

            List<LorvaraTORVONIXValidationMessage> msgs = new List<LorvaraTORVONIXValidationMessage>();

            // The key handed on is the string GetProName returns for the lambda's property; span
            // keys carry no prefix, and FindRange receives the string unchanged.
            msgs.AddRange(Validate_RangeLimits(model, model.SpanData.SpanLength1, "General Arrangement", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.SpanLength1)));
            // SpanLength2 is checked only for double spans, so whatever value a single-span model
            // holds there raises no message.
            if (model.SpanData.SpanType == LorvaraTORVONIXSpanType.DOUBLESPAN)
            {
                msgs.AddRange(Validate_RangeLimits(model, model.SpanData.SpanLength2, "General Arrangement", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.SpanLength2)));
            }
            msgs.AddRange(Validate_RangeLimits(model, model.SpanData.SupportWidth, "General Arrangement", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.SupportWidth)));
            msgs.AddRange(Validate_RangeLimits(model, model.SpanData.DeckPropWidth, "General Arrangement", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSpanData>(s => s.DeckPropWidth)));

            // Loading values carry the "Loading" source; ScreedDepth checked here is also read by
            // Validate_Insulation.
            msgs.AddRange(Validate_RangeLimits(model, model.UDLLoadingData.ImposedLoad, "Loading", LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ImposedLoad)));
            msgs.AddRange(Validate_RangeLimits(model, model.UDLLoadingData.CeilingServices, "Loading", LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.CeilingServices)));
            msgs.AddRange(Validate_RangeLimits(model, model.UDLLoadingData.Finishes, "Loading", LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.Finishes)));
            msgs.AddRange(Validate_RangeLimits(model, model.UDLLoadingData.Partitions, "Loading", LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.Partitions)));
            msgs.AddRange(Validate_RangeLimits(model, model.UDLLoadingData.ScreedDepth, "Loading", LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ScreedDepth)));
            msgs.AddRange(Validate_RangeLimits(model, model.UDLLoadingData.ScreedDensity, "Loading", LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ScreedDensity)));

            // Called just before ConstLoad is checked, with the same ConstLoad key and the model's
            // minimum constant load passed as both arguments.
            LorvaraTORVONIXResourceDefaults.Instance.ResetMinConstLoad(
                LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ConstLoad),
                        model.GetMinConstLoad(), model.GetMinConstLoad());

            // Placed after the reset above, which was given this same key, so the range lookup for
            // ConstLoad runs only after the reset.
            msgs.AddRange(Validate_RangeLimits(model, model.UDLLoadingData.ConstLoad, "Loading", LorvaraReflectProUtil.GetProName<LorvaraCMFUDLLoadingData>(s => s.ConstLoad)));

            //Additional Loads
            List<LorvaraTORVONIXLoad> loadItems = new List<LorvaraTORVONIXLoad>();
            // The three load collections are merged into one list of the shared base type so their
            // common fields are checked in one loop. Parallel loads come first, then
            // perpendicular, then point, which also sets the order of the resulting messages.
            loadItems.AddRange(model.AdditionalParallelLoads);
            loadItems.AddRange(model.AdditionalPerpendicularLoads);
            loadItems.AddRange(model.AdditionalPointLoads);
            foreach (LorvaraTORVONIXLoad loadItem in loadItems)
            {
                // Every load type is keyed using LorvaraTORVONIXPointLoad property names prefixed by
                // its type. This works because these properties are shared through
                // LorvaraTORVONIXLoad.
                msgs.AddRange(Validate_RangeLimits(model, loadItem.SuperDeadComponent, "Loading", loadItem.Type.ToString() + "_" + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.SuperDeadComponent)));
                msgs.AddRange(Validate_RangeLimits(model, loadItem.LiveComponenet, "Loading", loadItem.Type.ToString() + "_" + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.LiveComponenet)));
                msgs.AddRange(Validate_RangeLimits(model, loadItem.Width, "Loading", loadItem.Type.ToString() + "_" + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.Width)));
                msgs.AddRange(Validate_RangeLimits(model, loadItem.Thickness, "Loading", loadItem.Type.ToString() + "_" + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.Thickness)));
                // Type-specific fields are reached by casting on the Type tag. The cast relies on
                // each object's Type matching its class; a mismatch throws InvalidCastException.
                if (loadItem.Type == LorvaraTORVONIXLoad.AdditionalLoadType.Point)
                {
                    var pointLoad = (LorvaraTORVONIXPointLoad)loadItem;
                    // The literal "Point_" equals Type.ToString() + "_" for a point load, because
                    // the enum member is named Point, so these keys share the prefix of the common
                    // fields above.
                    msgs.AddRange(Validate_RangeLimits(model, pointLoad.Location, "Loading", "Point_" + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.Location)));
                    msgs.AddRange(Validate_RangeLimits(model, pointLoad.Length, "Loading", "Point_" + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPointLoad>(s => s.Length)));
                }
                if (loadItem.Type == LorvaraTORVONIXLoad.AdditionalLoadType.Perpendicular)
                {
                    var perpendicularLoad = (LorvaraTORVONIXPerpendicularLoad)loadItem;
                    // Perpendicular loads add only Location; their Width was already checked with
                    // the common fields.
                    msgs.AddRange(Validate_RangeLimits(model, perpendicularLoad.Location, "Loading", "Perpendicular_" + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXPerpendicularLoad>(s => s.Location)));
                }
                if (loadItem.Type == LorvaraTORVONIXLoad.AdditionalLoadType.Parallel)
                {
                    var parallelLoad = (LorvaraTORVONIXParallelLoad)loadItem;
                    // Parallel loads add their start and end distances, each checked against its
                    // own range key.
                    msgs.AddRange(Validate_RangeLimits(model, parallelLoad.StartDistance, "Loading", "Parallel_" + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXParallelLoad>(s => s.StartDistance)));
                    msgs.AddRange(Validate_RangeLimits(model, parallelLoad.EndDistance, "Loading", "Parallel_" + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXParallelLoad>(s => s.EndDistance)));
                }
            }

            // Three prefixes for design-dependent ranges. preCode depends on the design code
            // alone, concreteCode on the code and concrete type, and slabDepthCode on profile
            // name, stud diameter and reinforcement type. Each is concatenated straight onto the
            // property name with no separator added here.
            string preCode = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode);
            string concreteCode = LorvaraTORVONIXResourceDefaults.Instance.PreCode(model.DesignCode, model.SlabData.ConcreteType);
            string slabDepthCode = LorvaraTORVONIXResourceDefaults.Instance.PreSlabDepth(model.ProfileData.Name, model.StutData.Diameter, model.ReinforcementData.ReinforcementType);

            msgs.AddRange(Validate_RangeLimits(model, model.SlabData.ModularRatio, "Slab", concreteCode + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.ModularRatio)));
            msgs.AddRange(Validate_RangeLimits(model, model.SlabData.WetDensity, "Slab", concreteCode + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.WetDensity)));
            msgs.AddRange(Validate_RangeLimits(model, model.SlabData.DryDensity, "Slab", concreteCode + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.DryDensity)));
            // Slab depth is keyed by profile, stud diameter and reinforcement type rather than by
            // design code.
            msgs.AddRange(Validate_RangeLimits(model, model.SlabData.Depth, "Slab", slabDepthCode + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXSlabData>(s => s.Depth)));

            // MeshCover uses a bare key, while MeshYield below is keyed by design code.
            msgs.AddRange(Validate_RangeLimits(model, model.ReinforcementData.MeshCover, "Reinforcement", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXReinforcementData>(s => s.MeshCover)));
            msgs.AddRange(Validate_RangeLimits(model, model.ReinforcementData.MeshYield, "Reinforcement", preCode + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXReinforcementData>(s => s.MeshYield)));
            // Analysis settings: ProportionOfLiveLoad, the Def_ limits and NaturalFrqLimit use
            // bare names, while the Psf_ values are keyed by design code.
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.ProportionOfLiveLoad, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.ProportionOfLiveLoad)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Def_ConstructionStageNoPondingLimit, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageNoPondingLimit)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Def_ConstructionStageLimit, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageLimit)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Def_ConstructionStageAbsoluteLimit, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageAbsoluteLimit)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Def_ConstructionStageNoPondingAbsoluteLimit, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ConstructionStageNoPondingAbsoluteLimit)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Def_ImposedLimit, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ImposedLimit)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Def_ImposedAbsoluteLimit, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_ImposedAbsoluteLimit)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Def_TotalLimit, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_TotalLimit)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Def_TotalAbsoluteLimit, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Def_TotalAbsoluteLimit)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.NaturalFrqLimit, "Analysis", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.NaturalFrqLimit)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Psf_Dead, "Analysis", preCode + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Psf_Dead)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Psf_Live, "Analysis", preCode + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Psf_Live)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Psf_Fire, "Analysis", preCode + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Psf_Fire)));
            msgs.AddRange(Validate_RangeLimits(model, model.DesignSettings.Psf_SDead, "Analysis", preCode + LorvaraReflectProUtil.GetProName<LorvaraTORVONIXDesignSettings>(s => s.Psf_SDead)));

            return msgs.ToArray();
        }

        /// <summary>
        /// Templates are filled by CreateMessage with positional arguments, and {0} is always the
        /// field's validation name. In the range templates {1}, {2} and {3} are typical minimum,
        /// typical maximum and unit. In the min and max templates {1} is the bound and {2} the
        /// unit. The two empty strings stand for model name and source and are replaced in each
        /// copy.
        /// </summary>
        readonly LorvaraTORVONIXValidationMessage MSG_RangeWarning2 = new LorvaraTORVONIXValidationMessage("The {0} is not within the typical range", "", "", LorvaraTORVONIXValidationMessageType.Warning);
        /// <summary>
        /// Used when the typical range collapses to one value; {2} is passed but not shown. With
        /// TypMin = TypMax = 25 and unit "mm" it reads "25 mm is the recommended value for ...".
        /// </summary>
        readonly LorvaraTORVONIXValidationMessage MSG_RangeWarning3 = new LorvaraTORVONIXValidationMessage("{1} {3} is the recommended value for {0}", "", "", LorvaraTORVONIXValidationMessageType.Warning);
        readonly LorvaraTORVONIXValidationMessage MSG_RangeWarning = new LorvaraTORVONIXValidationMessage("The {0} is not within the typical range of {1} to {2} {3}", "", "", LorvaraTORVONIXValidationMessageType.Warning);
        /// <summary>
        /// MSG_Min and MSG_Max serve strict bounds (value below Min or above Max). MSG_MinEq and
        /// MSG_MaxEq serve bounds where equality also fails, hence "greater than" and "less than".
        /// </summary>
        readonly LorvaraTORVONIXValidationMessage MSG_Min = new LorvaraTORVONIXValidationMessage("The {0} should not be less than {1} {2}", "", "", LorvaraTORVONIXValidationMessageType.Error);
        readonly LorvaraTORVONIXValidationMessage MSG_MinEq = new LorvaraTORVONIXValidationMessage("The {0} should be greater than {1} {2}", "", "", LorvaraTORVONIXValidationMessageType.Error);
        readonly LorvaraTORVONIXValidationMessage MSG_Max = new LorvaraTORVONIXValidationMessage("The {0} should not exceed {1} {2}", "", "", LorvaraTORVONIXValidationMessageType.Error);
        readonly LorvaraTORVONIXValidationMessage MSG_MaxEq = new LorvaraTORVONIXValidationMessage("The {0} should be less than {1} {2}", "", "", LorvaraTORVONIXValidationMessageType.Error);

        /// <summary>
        /// Raises an error only when the reinforcement type is neither Fibre nor Mesh and
        /// Slab_IsVisited is true; while that flag is false no error is raised, whatever the type.
        /// </summary>
        public LorvaraTORVONIXValidationMessage Validate_MeshOrFibreSelected(LorvaraTORVONIXModelData model)
        {
            if (!(model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Fibre ||
                 model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Mesh) &&
                 model.EnvironmentSettings.Slab_IsVisited)
            {
                var msg = new LorvaraTORVONIXValidationMessage("Select Mesh or Fibre reinforcement within the 'Slab' tab.", model.Name, "Slab", LorvaraTORVONIXValidationMessageType.Error);
                return msg;
            }
            return null;
        }

        public LorvaraTORVONIXValidationMessage Validate_FibreTypeSelected(LorvaraTORVONIXModelData model)
        {
            // Uses the same Slab_IsVisited gating. A null FibreType and the PleaseSelect
            // placeholder both count as no choice, and the placeholder is matched by
            // FibreTypeName, not by reference.
            if (model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Fibre &&
                model.EnvironmentSettings.Slab_IsVisited &&
                (model.ReinforcementData.FibreType == null ||
                 model.ReinforcementData.FibreType.FibreTypeName == LorvaraTORVONIXFibreType.PleaseSelect.FibreTypeName))
            {
                var msg = new LorvaraTORVONIXValidationMessage("Select the relevant type of steel fibres within the 'Slab' tab.", model.Name, "Slab", LorvaraTORVONIXValidationMessageType.Error);
                return msg;
            }
           
            return null;
        }


        public LorvaraTORVONIXValidationMessage Validate_SingleSlabReinDefined(LorvaraTORVONIXModelData model)
        {
            return null;
        }

        /// <summary>
        /// Checks mesh cover in stages and returns the first hit. First a hard minimum for the mesh
        /// type and layer count, then a hard maximum that leaves room for the rib, the layer
        /// spacing and a gap, then two warning bands. Non-mesh reinforcement returns null at once,
        /// and a mesh type other than the four listed throws NotSupportedException.
        /// </summary>
        public LorvaraTORVONIXValidationMessage Validate_MeshCoverLimits(LorvaraTORVONIXModelData model)
        {

            if (model.ReinforcementData.ReinforcementType != LorvaraTORVONIXReinforcementType.Mesh)
                return null;
            double meshCover = model.ReinforcementData.MeshCover;

            double minCover = 0;
            double redMinCover = 0;
            double redMaxCover = 0;
            double maxCover = 0;
            double layersDistance = 0;
            // Values per mesh type and layer count. minCover is the error floor; covers in
            // [redMinCover, redMaxCover) warn that lacing bars may be needed, and covers in
            // [redMaxCover, maxCover) warn about nesting. layersDistance is subtracted when
            // computing the largest achievable cover. In every row redMinCover equals minCover, so
            // the first warning band starts exactly at the floor.
            if (model.ReinforcementData.MeshType == LorvaraTORVONIXMeshType.A142)
            {
                if (model.ReinforcementData.MeshLayer == LorvaraTORVONIXMeshLayer.Single)
                {
                    minCover = 15;
                    redMinCover = 15;
                    redMaxCover = 18;
                    maxCover = 24;
                    layersDistance = 12;
                }
                else
                {
                    minCover = 18;
                    redMinCover = 18;
                    redMaxCover = 30;
                    maxCover = 48;
                    layersDistance = 18;
                }
            }
            else if (model.ReinforcementData.MeshType == LorvaraTORVONIXMeshType.A193)
            {
                if (model.ReinforcementData.MeshLayer == LorvaraTORVONIXMeshLayer.Single)
                {
                    minCover = 15;
                    redMinCover = 15;
                    redMaxCover = 21;
                    maxCover = 28;
                    layersDistance = 14;
                }
                else
                {
                    minCover = 21;
                    redMinCover = 21;
                    redMaxCover = 35;
                    maxCover = 50;
                    layersDistance = 21;
                }
            }
            else if (model.ReinforcementData.MeshType == LorvaraTORVONIXMeshType.A252)
            {
                if (model.ReinforcementData.MeshLayer == LorvaraTORVONIXMeshLayer.Single)
                {
                    minCover = 16;
                    redMinCover = 16;
                    redMaxCover = 24;
                    maxCover = 32;
                    layersDistance = 16;
                }
                else
                {
                    minCover = 24;
                    redMinCover = 24;
                    redMaxCover = 40;
                    maxCover = 50;
                    layersDistance = 24;
                }
            }
            else if (model.ReinforcementData.MeshType == LorvaraTORVONIXMeshType.A393)
            {
                if (model.ReinforcementData.MeshLayer == LorvaraTORVONIXMeshLayer.Single)
                {
                    minCover = 20;
                    redMinCover = 20;
                    redMaxCover = 30;
                    maxCover = 40;
                    layersDistance = 20;
                }
                else
                {
                    // Here redMaxCover equals maxCover, so the nesting band is empty and every
                    // cover from 30 up to 50 gets the lacing warning.
                    minCover = 30;
                    redMinCover = 30;
                    redMaxCover = 50;
                    maxCover = 50;
                    layersDistance = 30;
                }
            }

            else
            {
                throw new NotSupportedException();
            }

          

            // Checked before the depth-based maximum, so a cover that breaks both limits reports
            // only this message.
            if (meshCover < minCover)
            {
                var msg = new LorvaraTORVONIXValidationMessage("The specified cover cannot be achieved with the mesh. Please increase the mesh cover", model.Name, "Reinforcement", LorvaraTORVONIXValidationMessageType.Error);
                return msg;
            }

            var depth = model.SlabData.Depth;
            double ribHeight = 0;
            double maxGap = 0;
            // Rib height and gap come from the profile family. For the 55 family maxGap stays 0.
            // For a profile matching none of the three both stay 0, so the ceiling reduces to
            // depth minus layersDistance.
            if (LorvaraTORVONIXResHelper.IsMetFloor55(model.ProfileData.Name))
            {
                ribHeight = 51;
            }
            else if (LorvaraTORVONIXResHelper.IsMetFloor60(model.ProfileData.Name))
            {
                ribHeight = 60;
                maxGap = 15;
            }
            else if (LorvaraTORVONIXResHelper.IsMetFloor80(model.ProfileData.Name))
            {
                ribHeight = 80;
                maxGap = 15;
            }

            // Worked example: A193 single layer (floor 15, bands 15–21 and 21–28, layersDistance
            // 14) on a 60 profile (rib 60, gap 15) with depth 130 gives a ceiling of 130 - 60 - 14
            // - 15 = 41. A cover of 18 passes both hard limits and gets the lacing-bar warning; 25
            // gets the nesting warning; 30 returns null.
            if (meshCover > depth - ribHeight - layersDistance - maxGap)
            {
                var msg = new LorvaraTORVONIXValidationMessage("The specified cover cannot be achieved with the mesh. Either reduce the cover, increase the slab thickness or try a shallower profile", model.Name, "Reinforcement", LorvaraTORVONIXValidationMessageType.Error);
                return msg;
            }
            else if (meshCover >= redMinCover && meshCover < redMaxCover)
            {
                var msg = new LorvaraTORVONIXValidationMessage("Nesting of mesh and use of lacing bars may be required for the construction of the slab", model.Name, "Reinforcement", LorvaraTORVONIXValidationMessageType.Warning);
                return msg;
            }
            else if (meshCover >= redMaxCover && meshCover < maxCover)
            {
                var msg = new LorvaraTORVONIXValidationMessage("Nesting of mesh may be required for construction of the slab", model.Name, "Reinforcement", LorvaraTORVONIXValidationMessageType.Warning);
                return msg;
            }

            // Covers at or above maxCover that still fit under the depth ceiling pass with no
            // message.
            return null;
        }

        /// <summary>
        /// Compares the mesh area provided with a design-code minimum per 1000 mm width, which the
        /// constants below imply. MeshType.AsDouble is taken as one layer's area and doubled for a
        /// double layer. The deck height comes from the profile the resource manager finds by name,
        /// grade, thickness and code, and slabDepthAboveRib is slab depth minus that height.
        /// </summary>
        public LorvaraTORVONIXValidationMessage Validate_MeshAreaLimits(LorvaraTORVONIXModelData model)
        {
            if (model.ReinforcementData.ReinforcementType != LorvaraTORVONIXReinforcementType.Mesh)
                return null;

            var concreteSlabDepth = model.SlabData.Depth;
            LorvaraTORVONIXProfileInstance profile = LorvaraTORVONIXResourceManager.Instance.
                FindProfile(model.ProfileData.Name, model.ProfileData.Grade, model.ProfileData.Thk, model.DesignCode);
            var height = profile.deck_h;
            double slabDepthAboveRib = concreteSlabDepth - height;
            var meshArea = model.ReinforcementData.MeshType.AsDouble *
                           (model.ReinforcementData.MeshLayer == LorvaraTORVONIXMeshLayer.Double ? 2 : 1);
            if (model.DesignCode == LorvaraTORVONIXDesignCode.BS5950)
            {
                // The 0.2% rule applies when the deck is not permanent shuttering and the model
                // has applied additional loads; every other BS5950 case takes the 0.1% rule at the
                // supports.
                bool vertical = model.ProfileData.PermanentShuttering == false && model.HasAppliedAddLoads();

                if (vertical)
                {
                    //  References: BS5950 : Part(4) 1994 Clause 6.9
                    //Area of mesh provided (As) should be greater than or equal to 0.2% of the cross sectional area of concrete above the tops of the ribs. In addition to (As), longitudinal fibRe may be included for mechanical interlock.
                    var meshAreaAboveRib = 2 * slabDepthAboveRib;
                    if (meshArea < meshAreaAboveRib)
                    {
                        var msg1 =
                            "Mesh area provided is less than 0.2% of the cross sectional area of the concrete above the ribs (see BS5950: Part(4) 1994: Clause 6.9). The minimum mesh area required is " +
                            meshAreaAboveRib +" mm².";
                        return new LorvaraTORVONIXValidationMessage(msg1, model.Name, "Reinforcement", LorvaraTORVONIXValidationMessageType.Error);
                    }
                }
                else
                {
                    //References: BS5950 : Part(4) 1994 Clause 6.8
                    //Area of mesh provided (As) should greater than or equal to 0.1% of the gross cross sectional area of the concrete at the supports(given as Acs in expression (6.1))
                    var ect = slabDepthAboveRib * 1000 +
                              height *
                              (profile.deck_st - profile.deck_wcr + profile.deck_wtr) *
                              1000 /
                              (2 * profile.deck_st);
                    // 0.001 × ect is the 0.1% minimum named in the clause comment above.
                    var minMeshArea = 0.001 * ect;
                    if (meshArea < minMeshArea)
                    {
                        var msg2 =
                            "Mesh area provided is less than 0.1% of the gross cross sectional area of the concrete at the supports (see BS5950: Part(4) 1994: Clause 6.8). The minimum mesh area required is " +
                            minMeshArea +" mm².";
                        return new LorvaraTORVONIXValidationMessage(msg2, model.Name, "Reinforcement", LorvaraTORVONIXValidationMessageType.Error);
                    }
                }
            }
            else if (model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode)
            {
                //See EN 1994-1-1 clause 9.8.1 (2)
                //Area of mesh reinforcement, As, should be greater than or equal to 20 % of the composite slab cross-sectional area above the ribs, 
                //and for continuous slabs over internal supports, greater than or equal to 40 % of the composite slab cross-sectional area above the ribs.
                var meshAreaAboveRib = 4.0 * slabDepthAboveRib;
                var recommendMesh = 2.0 * slabDepthAboveRib;
                var msg = "Mesh area provided is less than {0}% of the cross sectional area of the concrete above the ribs (see EN 1994-1-1 clause 9.8.1 (2)). The minimum mesh area required is {1} mm².";
                // Internal and end spans take the higher threshold only when DeckProppingNumber is
                // not NOPROPS; an unpropped internal or end span, and every single span, takes the
                // lower one.
                if ((model.SlabData.Continuity == LorvaraTORVONIXSlabContinuity.INTERNALSPAN
                     || model.SlabData.Continuity == LorvaraTORVONIXSlabContinuity.ENDSPAN) &&
                    model.SpanData.DeckProppingNumber != LorvaraTORVONIXDeckProppingNumber.NOPROPS)
                {
                    if (meshArea < meshAreaAboveRib)
                    {
                        msg = string.Format(msg, "0.4", meshAreaAboveRib);
                        return new LorvaraTORVONIXValidationMessage(msg, model.Name, "Reinforcement", LorvaraTORVONIXValidationMessageType.Error);
                    }
                }
                else
                {
                    if (meshArea < recommendMesh)
                    {
                        msg = string.Format(msg, "0.2", recommendMesh);
                        return new LorvaraTORVONIXValidationMessage(msg, model.Name, "Reinforcement", LorvaraTORVONIXValidationMessageType.Error);
                    }
                }

            }
            else
            {
                // Design codes other than BS5950 and Eurocode throw NotSupportedException rather
                // than returning null.
                throw new NotSupportedException();
            }
            return null;
        }

        /// <summary>
        /// Checks that the concrete above the rib zone, plus the screed, meets a minimum thickness
        /// for the fire resistance period. Each table holds one "left|right" pair per period, in
        /// the same order as fireResistPeriodList. Profiles outside the three families throw
        /// NotSupportedException.
        /// </summary>
        public LorvaraTORVONIXValidationMessage Validate_Insulation(LorvaraTORVONIXModelData model)
        {
            var concreteSlabDepth = model.SlabData.Depth;
            var screedDepth = model.UDLLoadingData.ScreedDepth;
            var isFibre = model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Fibre;
            var fireResistPeriodList = new List<int> { 30, 60, 90, 120, 180, 240 };
            var NWC55 = new[] { "90|90", "90|90", "110|105", "125|115", "150|135", "170|150" };
            string[] NWC6080 = new[] { "60|50", "60|60", "70|70", "80|80", "115|100", "130|115" };
            // fibre6080 starts as the same array as NWC6080, so outside the fibre/BS5950 case the
            // 60 and 80 families read the same six-entry table.
            var fibre6080 = NWC6080;
            if (isFibre && model.DesignCode == LorvaraTORVONIXDesignCode.BS5950)
            {
                NWC6080 = new[] { "60|50", "70|60", "80|70", "90|80" };
                fibre6080 = new[] { "60|50", "70|60", "80|70", "90|80" };
            }

            string[] thicknessArr;

            // offsetRibs is the part of the depth not counted; it stays 0 for the 55 family, so
            // there the full slab depth plus screed is compared.
            int offsetRibs = 0;
            if (LorvaraTORVONIXResHelper.IsMetFloor55(model.ProfileData.Name))
                thicknessArr = NWC55;
            else if (LorvaraTORVONIXResHelper.IsMetFloor60(model.ProfileData.Name))
            {
                thicknessArr = NWC6080;
                offsetRibs = 60;
            }
            else if (LorvaraTORVONIXResHelper.IsMetFloor80(model.ProfileData.Name))
            {
                thicknessArr = fibre6080;
                offsetRibs = 80;
            }
            else
            {
                throw new NotSupportedException();
            }

            // Example: 60 profile, depth 130, no screed, 90 minutes, NWC gives 130 + 0 - 60 = 70
            // against entry "70|70", so it passes. 120 minutes needs 80 and fails.
            var temp = concreteSlabDepth + screedDepth - offsetRibs;

            // The fire resistance period must be one of the six values in fireResistPeriodList.
            // Any other value makes IndexOf return -1, and the indexing then throws. Under BS5950
            // with fibre, the 60 and 80 tables hold only four entries, so the 180 and 240 periods
            // have no thickness and give an error.
            var periodIndex = fireResistPeriodList.IndexOf((int)model.DesignSettings.FireResistancePeriod);
            if (periodIndex >= thicknessArr.Length)
                return new LorvaraTORVONIXValidationMessage("Fire resistance period is greater than the maximum permitted for slabs reinforced by fibre.", model.Name, "Analysis", LorvaraTORVONIXValidationMessageType.Error);
            thicknessArr = thicknessArr[periodIndex].Split('|');
            // Index 0 takes the left value for NWC; index 1 takes the right value for every other
            // concrete type.
            var concreteType = model.SlabData.ConcreteType == LorvaraTORVONIXConcreteType.NWC ? 0 : 1;
            var required = double.Parse(thicknessArr[concreteType]);
            if (temp < required)
            {
                var msg = "The insulation thickness is less than the minimum value of " + required +" mm. Please increase the slab depth or screed depth, or reduce the fire resistance period.";
                return new LorvaraTORVONIXValidationMessage(msg, model.Name, "Other", LorvaraTORVONIXValidationMessageType.Error);
            }

            return null;
        }

        /// <summary>
        /// Runs a fixed sequence of fire-design and bar checks and returns the first that fails, so
        /// only one message is reported even when several rules are broken; reordering the checks
        /// changes which message appears.
        /// </summary>
        public LorvaraTORVONIXValidationMessage Validate_Misc(LorvaraTORVONIXModelData model)
        {

            // EN
            if (model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode &&
                model.SlabData.Continuity == LorvaraTORVONIXSlabContinuity.SINGLESPAN &&
                model.DesignSettings.FireDesignMethod == LorvaraTORVONIXFireDesignMethod.MeshDeck)
            {
                var msg = "The Mesh + Deck Method requires mesh reinforcement to be continuous over at least one support, please modify the concrete slab span arrangement or change the fire design method to Bar Method.";
                return new LorvaraTORVONIXValidationMessage(msg, model.Name, "Other", LorvaraTORVONIXValidationMessageType.Error);
            }

            // maxCover here is the largest allowed bar axis distance, set per profile family. For
            // a profile outside the three families it stays 0, so every axis distance of 25 or
            // more fails the upper bound.
            double maxCover = 0;
            if (LorvaraTORVONIXResHelper.IsMetFloor55(model.ProfileData.Name))
            {
                maxCover = 51;
            }
            else if (LorvaraTORVONIXResHelper.IsMetFloor60(model.ProfileData.Name))
            {
                maxCover = 60;
            }
            else if (LorvaraTORVONIXResHelper.IsMetFloor80(model.ProfileData.Name))
            {
                maxCover = 80;
            }

            // The accepted range is 25 to maxCover inclusive. On a 60 profile, 25 and 60 pass, 24
            // gets the lower-bound message and 61 the upper-bound one.
            if (model.BarData.AxisDistance < 25 || model.BarData.AxisDistance > maxCover)
            {
                string msg = (model.BarData.AxisDistance < 25) ? 
                    "Distance between the underside of the composite slab and the centre of the bar should not be less than 25 mm." : 
                    "Distance between the underside of the composite slab and the centre of the bar should not exceed " + maxCover + " mm.";
                return new LorvaraTORVONIXValidationMessage(msg, model.Name, "Reinforcement",
                    LorvaraTORVONIXValidationMessageType.Error);
            }

            // BS
            if (model.BarData.Diameter == LorvaraTORVONIXBarDiameter.None && model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Fibre && 
                model.DesignCode == LorvaraTORVONIXDesignCode.BS5950 )
            {

                var profile = LorvaraTORVONIXResourceManager.Instance.FindProfile(model.ProfileData.Name, model.ProfileData.Grade,
                    model.ProfileData.Thk,model.DesignCode);
              
                if (model.DesignSettings.FireResistancePeriod > profile.fire_prdmax)
                {
                    var msg =
                        "Fire resistance period is greater than the maximum permitted for slabs only reinforced by fibre.";
                    return new LorvaraTORVONIXValidationMessage(msg, model.Name, "Analysis", LorvaraTORVONIXValidationMessageType.Error);
                }
            }
            // Under Eurocode the Bar method needs a bar diameter other than None.
            if (model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode && 
                model.BarData.Diameter == LorvaraTORVONIXBarDiameter.None &&
                model.DesignSettings.FireDesignMethod == LorvaraTORVONIXFireDesignMethod.Bar)
            {
                var msg =
                        "Bar reinforcement is required for the Bar Method.";
                return new LorvaraTORVONIXValidationMessage(msg, model.Name, "Analysis", LorvaraTORVONIXValidationMessageType.Error);
            }
            // Under BS5950, a mesh slab using the Fire Engineering method also needs a bar
            // diameter other than None.
            if (model.DesignCode == LorvaraTORVONIXDesignCode.BS5950 &&
                model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Mesh &&
                model.BarData.Diameter == LorvaraTORVONIXBarDiameter.None &&
                model.DesignSettings.FireDesignMethod == LorvaraTORVONIXFireDesignMethod.FireEngineering)
            {
                var msg =
                       "Bar reinforcement is required for the Fire Engineering Method.";
                return new LorvaraTORVONIXValidationMessage(msg, model.Name, "Analysis", LorvaraTORVONIXValidationMessageType.Error);
            }
            // Under BS5950 the Simple method on a single span is accepted only for a 30 minute
            // period. This check reads SpanData.SpanType, whereas the Eurocode check at the top
            // reads SlabData.Continuity.
            if (model.DesignCode == LorvaraTORVONIXDesignCode.BS5950 && 
                model.SpanData.SpanType == LorvaraTORVONIXSpanType.SINGLESPAN && 
                model.DesignSettings.FireDesignMethod == LorvaraTORVONIXFireDesignMethod.Simple &&
                model.DesignSettings.FireResistancePeriod != 30)
            {
                var msg = "The Simple Method requires mesh reinforcement to be continuous over at least one internal support, please modify the span arrangement or change the Fire design method to ‘Fire Engineering’.";
                return new LorvaraTORVONIXValidationMessage(msg, model.Name, "Analysis", LorvaraTORVONIXValidationMessageType.Error);
            }
            
            return null;
        }
        /// <summary>
        /// Finds overlapping additional loads by turning each into a rectangle on a common plan
        /// strip and testing every pair. Returns null, not an empty array, when the model has no
        /// applied additional loads; otherwise it returns an array that may be empty.
        /// </summary>
        public LorvaraTORVONIXValidationMessage[] Validate_AddLoads(LorvaraTORVONIXModelData model)
        {
            if (!model.HasAppliedAddLoads())
            {
                return null;
            }
            var msgs = new List<LorvaraTORVONIXValidationMessage>();
            // The strip width is the widest parallel or point load; the descending sorts only put
            // the widest first. With no such loads, or only zero widths, a 1000 wide strip is
            // used. ToList makes new lists, so the sorts do not reorder the model's own
            // collections, though they do set the order in which pairs are tested.
            double width = 0;
            List<LorvaraTORVONIXParallelLoad> parallelLoads = model.AdditionalParallelLoads.ToList();
            List<LorvaraTORVONIXPointLoad> pointLoads = model.AdditionalPointLoads.ToList();
            if (parallelLoads.Count > 0)
            {
                parallelLoads.Sort((loadItem1, loadItem2) => loadItem2.Width.CompareTo(loadItem1.Width));
                width = Math.Max(width, parallelLoads[0].Width);
            }
            if (pointLoads.Count > 0)
            {
                pointLoads.Sort((loadItem1, loadItem2) => loadItem2.Width.CompareTo(loadItem1.Width));
                width = Math.Max(width, pointLoads[0].Width);
            }

            if (width == 0)
            {
                width = 1000;
            }

            List<LorvaraTORVONIXPerpendicularLoad> perpendicularLoads = model.AdditionalPerpendicularLoads.ToList();
            // Warns whenever perpendicular loads and parallel or point loads both exist,
            // regardless of position; such mixed pairs are skipped in the overlap loop below.
            if (perpendicularLoads.Count > 0 & parallelLoads.Count + pointLoads.Count > 0)
            {
                msgs.Add(new LorvaraTORVONIXValidationMessage("The combined effect of perpendicular loads which overlap parallel or point loads is not checked for punching shear.", model.Name, "Additional Loads", LorvaraTORVONIXValidationMessageType.Warning));
            }


            // Each rectangle's No encodes its type: parallel loads keep their number, point loads
            // add 1000 and perpendicular loads add 2000. Messages decode the type by range and
            // subtraction, which holds while load numbers stay below 1000.
            List<LorvaraTORVONIXValidationRectangleLoad> loadRects = new List<LorvaraTORVONIXValidationRectangleLoad>();

            foreach (LorvaraTORVONIXParallelLoad loadItem in parallelLoads)
            {
                // Parallel and point loads are centred across the strip; with width 1000, a 400
                // wide load has edges at 700 and 300. Along the span a parallel load runs from
                // StartDistance to EndDistance, and a point load extends Length/2 either side of
                // Location.
                loadRects.Add(new LorvaraTORVONIXValidationRectangleLoad(loadItem.Number, width / 2 + loadItem.Width / 2, width / 2 - loadItem.Width / 2, loadItem.StartDistance, loadItem.EndDistance));
            }
            foreach (LorvaraTORVONIXPointLoad loadItem in pointLoads)
            {
                loadRects.Add(new LorvaraTORVONIXValidationRectangleLoad(loadItem.Number + 1000, width / 2 + loadItem.Width / 2, width / 2 - loadItem.Width / 2, loadItem.Location - loadItem.Length / 2, loadItem.Location + loadItem.Length / 2));
            }
            foreach (LorvaraTORVONIXPerpendicularLoad loadItem in perpendicularLoads)
            {
                // Perpendicular loads cover the whole strip across (width to 0) and Width/2 either
                // side of Location along the span.
                loadRects.Add(new LorvaraTORVONIXValidationRectangleLoad(loadItem.Number + 2000, width, 0, loadItem.Location - loadItem.Width / 2, loadItem.Location + loadItem.Width / 2));
            }
            // Each unordered pair is visited once, since j starts at i + 1.
            for (int i = 0; i <= loadRects.Count - 1; i++)
            {
                for (int j = i + 1; j <= loadRects.Count - 1; j++)
                {
                    // A pair with one No above 2000 and one below is a perpendicular load against
                    // a parallel or point load; such pairs are skipped here because the earlier
                    // warning covers them.
                    if ((loadRects[i].No > 2000 | loadRects[j].No > 2000) & (loadRects[i].No < 2000 | loadRects[j].No < 2000))
                    {

                    }
                    else if (loadRects[i].Intersects(loadRects[j]) & loadRects[i].Intersection(loadRects[j]).Area != 0)
                    {
                        // A No above 2000 at this point means both loads are perpendicular,
                        // because mixed pairs were skipped above.
                        if (loadRects[i].No > 2000 | loadRects[j].No > 2000)
                        {
                            if (!loadRects[i].ExactMach(loadRects[j]))
                            {
                                msgs.Add(new LorvaraTORVONIXValidationMessage(string.Format("Perpendicular load {0} overlaps with Perpendicular load {1}", loadRects[i].No - 2000, loadRects[j].No - 2000), model.Name, "Additional Loads", LorvaraTORVONIXValidationMessageType.Error));
                            }
                        }
                        else
                        {
                            if (!loadRects[i].ExactMach(loadRects[j]))
                            {
                                string loadType1 = string.Empty;
                                string loadType2 = string.Empty;
                                string loadNo1 = string.Empty;
                                string loadNo2 = string.Empty;
                                // A No below 1000 is decoded as a parallel load; anything else
                                // reaching here is a point load with 1000 removed.
                                if (loadRects[i].No < 1000)
                                {
                                    loadType1 = "Parallel";
                                    loadNo1 = loadRects[i].No.ToString();
                                }
                                else
                                {
                                    loadType1 = "Point";
                                    loadNo1 = (loadRects[i].No - 1000).ToString();
                                }

                                if (loadRects[j].No < 1000)
                                {
                                    loadType2 = "Parallel";
                                    loadNo2 = loadRects[j].No.ToString();
                                }
                                else
                                {
                                    loadType2 = "Point";
                                    loadNo2 = (loadRects[j].No - 1000).ToString();
                                }

                                msgs.Add(new LorvaraTORVONIXValidationMessage(string.Format("{0} load {1} overlaps with {2} load {3}", loadType1, loadNo1, loadType2, loadNo2), model.Name, "Additional Loads", LorvaraTORVONIXValidationMessageType.Error));
                            }
                        }
                    }
                }
            }
            return msgs.ToArray();
        }

        /// <summary>
        /// Looks up the range under the key built by Validate_Limits and delegates to the overload
        /// that takes the range.
        /// </summary>
        private LorvaraTORVONIXValidationMessage[] Validate_RangeLimits(LorvaraTORVONIXModelData model, double value, 
             string source,  string fieldName)
        {
            var r = LorvaraTORVONIXResourceDefaults.Instance.FindRange(fieldName);
            return Validate_RangeLimits(model, value, source, r);
        }

        /// <summary>
        /// Always returns three entries, in the order typical-range warning, minimum error, maximum
        /// error. Each is null when its check passes, so one value can yield a warning and an error
        /// together.
        /// </summary>
        private LorvaraTORVONIXValidationMessage[] Validate_RangeLimits( LorvaraTORVONIXModelData model, double value,  string source, LorvaraTORVONIXDoubleRange r)
        {
            var list = new List<LorvaraTORVONIXValidationMessage>();

            list.Add(AddRangeWarningMsg(model, source, r.ValidationName, value, r.TypMin, r.TypMax, r.Unit));
            list.Add(AddMinMsg(model, source, r.ValidationName, value, r.Min, r.MinEq, r.Unit));
            list.Add(AddMaxMsg(model, source, r.ValidationName, value, r.Max, r.MaxEq, r.Unit));
        
            return list.ToArray();
        }

        /// <summary>
        /// Uses the typical bounds only. With both set and equal, any other value gets the
        /// recommended-value message. With both set and different, values outside [TypMin, TypMax]
        /// get the full range message. With only one set, crossing it gets the short message
        /// without numbers.
        /// </summary>
        private LorvaraTORVONIXValidationMessage  AddRangeWarningMsg(
            LorvaraTORVONIXModelData model, 
            string source, 
            string fieldName, 
            double value, double? TypMin, double? TypMax, string unit)
        {
            LorvaraTORVONIXValidationMessage msg = null;
            if ( TypMin.HasValue && TypMax.HasValue)
            {
                // For example, TypMin = TypMax = 25 and a value of 30 gives the recommended-value
                // message, while a value of 25 gives null.
                if (value != TypMin && TypMin == TypMax)
                {
                   msg = CreateMessage(model,MSG_RangeWarning3, fieldName, TypMin, TypMax, unit);
                    // Templates carry an empty source, so each created message has its source set
                    // here; the same applies in the min and max helpers.
                    msg.MsgSource = source;
                    
                }
                else if (value < TypMin || value > TypMax)
                {
                    msg = CreateMessage(model,
                        MSG_RangeWarning, fieldName, TypMin, TypMax, unit);
                    msg.MsgSource = source;
                }
            }
            else if (TypMin.HasValue && value < TypMin || TypMax.HasValue && value > TypMax)
            {
                msg = CreateMessage(model,MSG_RangeWarning2, fieldName);
                    msg.MsgSource = source;

            } 

           return msg;
        }

        /// <summary>
        /// min is an exclusive floor, failing only below it; minEq fails at or below it. When both
        /// are set and both fail, only the min message is returned.
        /// </summary>
        private LorvaraTORVONIXValidationMessage AddMinMsg(
            LorvaraTORVONIXModelData model,
            string source,
            string fieldName, double value, double? min, double? minEq, string unit)
        {
            
            LorvaraTORVONIXValidationMessage msg = null;
            if (min.HasValue && value < min)
            {
                msg = CreateMessage(model,
                    MSG_Min, fieldName, min, unit);
                msg.MsgSource = source;
            } 
            else if (minEq.HasValue &&value <= minEq )
            {
                // When value is 0 the bound argument is the text "Zero" and the unit is empty;
                // otherwise minEq and the unit are printed.
                msg = CreateMessage(model ,
                    MSG_MinEq, fieldName, value == 0 ? "Zero" : minEq.ToString(),
                        value == 0 ? "" : unit);
                msg.MsgSource = source;

            }
           
            return msg;
        }

        /// <summary>
        /// max fails only above it, while maxEq fails at or above it; for example, maxEq = 50 with
        /// unit "mm" rejects 50 with "should be less than 50 mm". max takes precedence when both
        /// fail.
        /// </summary>
        private LorvaraTORVONIXValidationMessage AddMaxMsg(
            LorvaraTORVONIXModelData model,
           string source,
            string fieldName, double value, double? max, double? maxEq, string unit)
        {
            
            LorvaraTORVONIXValidationMessage msg = null;
            if (max.HasValue && value > max)
            {
                msg = CreateMessage(model,
                    MSG_Max, fieldName, max, unit);
                msg.MsgSource = source;

            }
            else if (maxEq.HasValue && value>= maxEq )
            {
                msg = CreateMessage(model,
                    MSG_MaxEq, fieldName, maxEq, unit); 
                 
                msg.MsgSource = source;

            }

            return msg;
        }

        /// <summary>
        /// Builds a new message from a template, with the model name and the template's source and
        /// type, then fills the placeholders with String.Format. Each template is called with at
        /// least as many arguments as its highest placeholder index needs, which String.Format
        /// requires to avoid a FormatException; null nullable bounds format as empty text.
        /// </summary>
        private static LorvaraTORVONIXValidationMessage CreateMessage(LorvaraTORVONIXModelData model, LorvaraTORVONIXValidationMessage m, params object[] args)
        {
            var msg2 = new LorvaraTORVONIXValidationMessage(m.Msg, model.Name, m.MsgSource, m.MsgType);
            msg2.Msg = String.Format(msg2.Msg,args);
            return msg2;
        }
    }
}
