/*
 * Maps integer codes onto three shared reinforcement instances, each with a display label. Convert
 * never throws: 0 gives Fibre, 1 gives Mesh, and any other number falls back to PleaseSelect. The
 * implicit operator routes every int assignment through Convert.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    public class LorvaraTORVONIXReinforcementType
    {
        /// <summary>
        /// For example, 5 and -1 both return PleaseSelect, so an unknown stored code turns into
        /// PleaseSelect instead of raising an error.
        /// </summary>
        public static LorvaraTORVONIXReinforcementType Convert(int prisaviaValue)
        {
            if (LorvaraTORVONIXReinforcementType.Fibre.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXReinforcementType.Fibre;
            }
            else if (LorvaraTORVONIXReinforcementType.Mesh.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXReinforcementType.Mesh;
            }
            else
            {
                return LorvaraTORVONIXReinforcementType.PleaseSelect;
            }
        }

        /// <summary>
        /// Only int to type is provided; reading the number back means using PrisaviaValue directly.
        /// </summary>
        public static implicit operator LorvaraTORVONIXReinforcementType(int value)
        {
            return Convert(value);
        }

        /// <summary>
        /// PleaseSelect therefore shows as "Please Select", which can serve as the empty choice in
        /// a list.
        /// </summary>
        public override string ToString()
        {
            return Label;
        }



        //Reinforcement type

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        /// <summary>
        /// -1 lies outside the 0 and 1 codes used by Fibre and Mesh, so this entry cannot collide
        /// with a real reinforcement type.
        /// </summary>
        public static LorvaraTORVONIXReinforcementType PleaseSelect = new LorvaraTORVONIXReinforcementType { Label = "Please Select", PrisaviaValue = -1 };
        public static LorvaraTORVONIXReinforcementType Fibre = new LorvaraTORVONIXReinforcementType { Label = "Fibre", PrisaviaValue = 0 };
        public static LorvaraTORVONIXReinforcementType Mesh = new LorvaraTORVONIXReinforcementType { Label = "Mesh", PrisaviaValue = 1 };
    }
}
