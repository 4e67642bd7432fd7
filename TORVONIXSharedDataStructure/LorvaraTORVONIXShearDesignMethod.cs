/*
 * Maps integer codes 0, 1 and 2 onto three shared shear design method instances, each with a
 * display label. Conversions run both ways: int to instance through Convert, and instance back to
 * int through PrisaviaValue. Unlike the reinforcement type, an unmatched number is not given a
 * default.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    public class LorvaraTORVONIXShearDesignMethod
    {
        /// <summary>
        /// For example, 2 returns PartialInteraction, while 3 or -1 throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXShearDesignMethod Convert(int prisaviaValue)
        {
            if (LorvaraTORVONIXShearDesignMethod.none.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXShearDesignMethod.none;
            }
            else if (LorvaraTORVONIXShearDesignMethod.mk.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXShearDesignMethod.mk;
            }
            else if (LorvaraTORVONIXShearDesignMethod.PartialInteraction.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXShearDesignMethod.PartialInteraction;
            }
            throw new NotSupportedException();
        }

        /// <summary>
        /// Because this conversion is implicit, assigning an out-of-range int throws at the
        /// assignment itself.
        /// </summary>
        public static implicit operator LorvaraTORVONIXShearDesignMethod(int value)
        {
            return Convert(value);
        }

        /// <summary>
        /// An int in the range 0 to 2 comes back unchanged after a conversion to an instance and
        /// back to int.
        /// </summary>
        public static implicit operator int(LorvaraTORVONIXShearDesignMethod value)
        {
            return value.PrisaviaValue;
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        public static LorvaraTORVONIXShearDesignMethod none = new LorvaraTORVONIXShearDesignMethod { Label = "None", PrisaviaValue = 0 };
        public static LorvaraTORVONIXShearDesignMethod mk = new LorvaraTORVONIXShearDesignMethod { Label = "m & k", PrisaviaValue = 1 };
        public static LorvaraTORVONIXShearDesignMethod PartialInteraction = new LorvaraTORVONIXShearDesignMethod { Label = "Partial Interaction", PrisaviaValue = 2 };
    }
}
