using TORVONIXShared.DataStructure;

namespace TORVONIXShared
{
    /// <summary>
    /// Rules deciding which inputs apply to a calculation.
    /// </summary>
    public static class LorvaraTORVONIXLogic
    {
        /// <summary>
        /// The prop width applies only when the deck is propped.
        /// </summary>
        public static bool IsDeckProppingWidthApplicable(LorvaraTORVONIXDeckProppingNumber n)
        {
            return n != LorvaraTORVONIXDeckProppingNumber.NOPROPS;
        }

        public static bool IsSuperDeadParFactorApplicable(LorvaraTORVONIXDesignCode code)
        {
            return code == LorvaraTORVONIXDesignCode.BS5950;
        }

        public static bool IsFireParFactorApplicable(LorvaraTORVONIXDesignCode code)
        {
            return code == LorvaraTORVONIXDesignCode.BS5950;
        }

        /// <summary>
        /// Fibre is offered under Eurocode always and under BS5950 for any deck grade but 500; the
        /// grade must then parse as a number.
        /// </summary>
        public static bool IsFibreDosageApplicable(LorvaraTORVONIXDesignCode code, string grade)
        {
            return code == LorvaraTORVONIXDesignCode.Eurocode || (code == LorvaraTORVONIXDesignCode.BS5950 && double.Parse(grade) != 500);
        }
    }
}
