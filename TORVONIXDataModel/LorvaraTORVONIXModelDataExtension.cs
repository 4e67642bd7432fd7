/*
 * Provides stateless extension methods on LorvaraTORVONIXModelData. Most answer whether an input
 * or option applies to the model, going by its design code, span type, permanent shuttering or
 * reinforcement type. Some delegate to TORVONIXShared.LorvaraTORVONIXLogic. The others report
 * analysis state, look up the profile depth, detect non-zero additional loads and work out the
 * minimum construction load. Each method reads the model's sub-objects directly, so a null
 * SpanData, ProfileData or ReinforcementData throws a NullReferenceException.
 */
using TORVONIXDataResources;
using TORVONIXShared.DataStructure;
using System;

namespace TORVONIXDataModel
{
    public static class LorvaraTORVONIXModelDataExtension
    {
        /// <summary>
        /// Only checks that AnalysisOutput is set; it says nothing about whether the model passed.
        /// </summary>
        public static bool IsAnalysed(this LorvaraTORVONIXModelData model)
        {
            return model.AnalysisOutput != null;
        }

        public static bool IsDeckProppingWidthApplicable(this LorvaraTORVONIXModelData model)
        {
            return TORVONIXShared.LorvaraTORVONIXLogic.IsDeckProppingWidthApplicable(model.SpanData.DeckProppingNumber);
        }

        /// <summary>
        /// Any span type other than DOUBLESPAN always qualifies. A double span qualifies only when
        /// its two lengths are exactly equal.
        /// </summary>
        public static bool IsDeckProppingNumberApplicable(this LorvaraTORVONIXModelData model)
        {
            return model.SpanData.SpanType != LorvaraTORVONIXSpanType.DOUBLESPAN || IsEqualSpan(model);
        }

        public static bool IsSuperDeadParFactorApplicable(this LorvaraTORVONIXModelData model)
        {
            return TORVONIXShared.LorvaraTORVONIXLogic.IsSuperDeadParFactorApplicable(model.DesignCode);
        }

        public static bool IsFireParFactorApplicable(this LorvaraTORVONIXModelData model)
        {
            return TORVONIXShared.LorvaraTORVONIXLogic.IsFireParFactorApplicable(model.DesignCode);
        }

        public static bool IsMeshSelected(this LorvaraTORVONIXModelData model)
        {
            return model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Mesh;
        }

        public static bool IsFibreSelected(this LorvaraTORVONIXModelData model)
        {
            // Under BS5950 this is false even when fibre reinforcement is chosen; use
            // IsFibreTypeSelected for a check that covers both codes.
            return IsEurocode(model) && model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Fibre;
        }

        public static bool IsFibreTypeSelected(this LorvaraTORVONIXModelData model)
        {
            // The reinforcement type must be Fibre. Under BS5950 nothing more is needed. Under
            // Eurocode a fibre type must also be non-null and have a name other than the
            // PleaseSelect placeholder; the comparison is by name, not by reference.
            return (IsBS(model) || (IsEurocode(model) && model.ReinforcementData.FibreType != null && model.ReinforcementData.FibreType.FibreTypeName != LorvaraTORVONIXFibreType.PleaseSelect.FibreTypeName)) && model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Fibre;
        }

        public static bool IsFibreDosageApplicable(this LorvaraTORVONIXModelData model)
        {
            return TORVONIXShared.LorvaraTORVONIXLogic.IsFibreDosageApplicable(model.DesignCode, model.ProfileData.Grade);
        }

        public static bool IsStudApplicable(this LorvaraTORVONIXModelData model)
        {
            // A stud diameter of None means no studs are in use.
            return !(model.StutData.Diameter == LorvaraTORVONIXStudDiameter.None);
        }

        public static bool IsBarApplicable(this LorvaraTORVONIXModelData model)
        {
            return !(model.BarData.Diameter == LorvaraTORVONIXBarDiameter.None);
        }

        public static bool IsSpan2Applicable(this LorvaraTORVONIXModelData model)
        {
            return model.SpanData.SpanType == LorvaraTORVONIXSpanType.DOUBLESPAN;
        }

        /// <summary>
        /// Uses exact double equality on the lengths, so 6.0 and 6.0000001 count as unequal.
        /// SpanData.EqualSpans is not read.
        /// </summary>
        public static bool IsEqualSpan(this LorvaraTORVONIXModelData model)
        {
            return model.SpanData.SpanLength1 == model.SpanData.SpanLength2;
        }

        public static bool IsSlabContinuityApplicable(this LorvaraTORVONIXModelData model)
        {
            return model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode;
        }
        public static bool IsSingleSlabSpanApplicable(this LorvaraTORVONIXModelData model)
        {
            // Depends on the explicit conversion of LorvaraTORVONIXPermanentShuttering to bool.
            // The methods below that cast the same value also depend on it.
            return model.SpanData.SpanType == LorvaraTORVONIXSpanType.SINGLESPAN && !(bool)model.ProfileData.PermanentShuttering;
        }

        public static bool IsEndSlabSpanApplicable(this LorvaraTORVONIXModelData model)
        {
            return !(bool)model.ProfileData.PermanentShuttering;
        }

        /// <summary>
        /// Loading input is relevant only without permanent shuttering, which is the same rule
        /// IsEndSlabSpanApplicable uses.
        /// </summary>
        public static bool IsLoadingDataApplicable(this LorvaraTORVONIXModelData model)
        {
            return !(bool)model.ProfileData.PermanentShuttering;
        }

        public static bool IsProportionOfLiveLoadApplicable(this LorvaraTORVONIXModelData model)
        {
            return model.DesignCode == LorvaraTORVONIXDesignCode.BS5950;
        }

        public static bool IsPsf_SDeadApplicable(this LorvaraTORVONIXModelData model)
        {
            return model.DesignCode == LorvaraTORVONIXDesignCode.BS5950;
        }

        public static bool IsPsf_FireApplicable(this LorvaraTORVONIXModelData model)
        {
            return model.DesignCode == LorvaraTORVONIXDesignCode.BS5950;
        }

        public static bool IsBuildingCategoryApplicable(this LorvaraTORVONIXModelData model)
        {
            return model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode;
        }

        public static double GetProfileDepth(this LorvaraTORVONIXModelData model)
        {
            return LorvaraTORVONIXResHelper.GetProfileDepth(model.ProfileData.Name);
        }

        /// <summary>
        /// Returns false whenever ApplyAddLoading is off, even if loads hold values. Otherwise it
        /// scans the parallel, perpendicular and point lists in turn and stops at the first load
        /// with a non-zero super-dead or live component. Empty lists give false.
        /// </summary>
        public static bool HasAppliedAddLoads(this LorvaraTORVONIXModelData model)
        {
            if (!model.ApplyAddLoading) return false;

            foreach (var load in model.AdditionalParallelLoads)
            {
                if (load.SuperDeadComponent != 0d || load.LiveComponenet != 0d) return true;
            }
            foreach (var load in model.AdditionalPerpendicularLoads)
            {
                if (load.SuperDeadComponent != 0d || load.LiveComponenet != 0d) return true;
            }
            foreach (var load in model.AdditionalPointLoads)
            {
                if (load.SuperDeadComponent != 0d || load.LiveComponenet != 0d) return true;
            }

            return false;
        }

        /// <summary>
        /// Under BS5950 the result is the larger of 1.5 and 4.5 divided by the governing span,
        /// rounded to 2 places. The governing span is the longer of the two for a double span,
        /// otherwise span 1. For example, a span of 2.5 gives 1.8, a span of 4 gives 1.5, and
        /// double spans of 2 and 3 give 1.5. A zero span yields infinity. Every other code returns
        /// 1.5.
        /// </summary>
        public static double GetMinConstLoad(this LorvaraTORVONIXModelData model)
        {
            return model.DesignCode == LorvaraTORVONIXDesignCode.BS5950 ? Math.Round(Math.Max(1.5, 4.5 / (IsSpan2Applicable(model) ? Math.Max(model.SpanData.SpanLength1, model.SpanData.SpanLength2) : model.SpanData.SpanLength1)), 2) : 1.5;
        }

        public static bool IsBS(this LorvaraTORVONIXModelData model)
        {
            return model.DesignCode == LorvaraTORVONIXDesignCode.BS5950;
        }

        public static bool IsEurocode(this LorvaraTORVONIXModelData model)
        {
            return model.DesignCode == LorvaraTORVONIXDesignCode.Eurocode;
        }
    }
}
