/*
 * Holds one named check result: a numeric value, a limit that starts at 1, a category from the
 * enum and an applicability flag. Passed runs the stored value through the shared UnityFactor
 * function and compares the result with Limit. IsServCheck marks five categories as serviceability
 * checks. The shorter public constructors chain to the four-argument one, defaulting the type to
 * UnDefined and applicability to true.
 */
using System;
using TORVONIXShared;

namespace TORVONIXAnalysisOutput
{
    public enum LorvaraTORVONIXUnityFactorType
    {
        /// <summary>
        /// UnDefined is the type given by the two-argument constructor.
        /// </summary>
        UnDefined = 0,
        DeckBending = 1, DeckVerticalShear = 2, DeckWebCrushing = 3, MomentShearInteraction = 4, MomentWebCrush = 5,
        SlabBending = 6, SlabVerticalShear = 7, SlabShearBond = 8, SlabShearPunch= 9,
        DeckDefDuringConst = 10, DeckDefTotal = 11, NaturalFrequency = 12, ImposedDef = 13, InteractionAtInternalSpan = 14, Fire = 15,
        Normal = 16, LessThan = 17, EofE = 18
    }

    public class LorvaraTORVONIXUnityFactorOutput
    {
        /// <summary>
        /// Parameterless and private, it leaves Limit at 0 and Name null, unlike the public
        /// constructors.
        /// </summary>
        private LorvaraTORVONIXUnityFactorOutput()
        {

        }

        public LorvaraTORVONIXUnityFactorOutput(String name, Double value)
            : this(name, value, LorvaraTORVONIXUnityFactorType.UnDefined, true)
        {

        }

        public LorvaraTORVONIXUnityFactorOutput(String name, Double value, LorvaraTORVONIXUnityFactorType type)
            : this(name, value, type, true)
        {

        }

        public LorvaraTORVONIXUnityFactorOutput(String name, Double value, LorvaraTORVONIXUnityFactorType type, Boolean isApplicable)
        {
            Name = name;
            Value = value;
            IsApplicable = isApplicable;
            Type = type;
            // With Limit at 1, a converted value of 0.95 passes and 1.02 fails.
            Limit = 1;
        }

        public String Name { get; set; }
        public Double Value { get; set; }
        public Double Limit { get; set; }
        public Boolean Passed
        {
            get
            {
                Double presenceFactor = Value;
                Double unityFactor = LorvaraTORVONIXSharedFun.UnityFactor(presenceFactor);
                // Equality counts as a pass.
                if (unityFactor <= Limit) return true;
                else return false;
            }
        }
        public Boolean IsServCheck
        {
            get
            {
                // Only values 10 to 14 qualify; Fire, UnDefined and every other category return
                // false.
                if (Type == LorvaraTORVONIXUnityFactorType.DeckDefDuringConst ||
                    Type == LorvaraTORVONIXUnityFactorType.DeckDefTotal ||
                    Type == LorvaraTORVONIXUnityFactorType.NaturalFrequency ||
                    Type == LorvaraTORVONIXUnityFactorType.ImposedDef ||
                    Type == LorvaraTORVONIXUnityFactorType.InteractionAtInternalSpan)
                    return true;
                else return false;
            }
        }
        public Boolean IsApplicable
        {
            get; set;
        }
        public LorvaraTORVONIXUnityFactorType Type
        {
            get; set;
        }
    }

}
