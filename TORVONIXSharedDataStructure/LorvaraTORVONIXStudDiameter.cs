/*
 * Holds three fixed stud diameter instances, each pairing a display label with a numeric value,
 * and converts between them and double. Conversion from double hands back the matching shared
 * static instance rather than a new object; conversion to double reads Value.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Diameter options in which None is stored as 0.0.
    /// </summary>
    public class LorvaraTORVONIXStudDiameter
    {
        public override string ToString()
        {
            // Returns the label rather than the number, so None displays as "None", not "0".
            return Label;
        }

        /// <summary>
        /// Uses exact double equality, so only 0, 16 and 19 match; a computed value such as
        /// 16.0000001 throws NotSupportedException.
        /// </summary>
        public static implicit operator LorvaraTORVONIXStudDiameter(double value)
        {
            // Checks run in order None, 16, 19; for example, 19.0 fails the first two and returns
            // the shared _19 instance.
            if (value == LorvaraTORVONIXStudDiameter.None.Value)
            {
                return LorvaraTORVONIXStudDiameter.None;
            }
            else if (value == LorvaraTORVONIXStudDiameter._16.Value)
            {
                return LorvaraTORVONIXStudDiameter._16;
            }
            else if (value == LorvaraTORVONIXStudDiameter._19.Value)
            {
                return LorvaraTORVONIXStudDiameter._19;
            }
            throw new NotSupportedException();
        }

        public static explicit operator double(LorvaraTORVONIXStudDiameter value)
        {
            // A null argument throws NullReferenceException here, because Value is read directly.
            return value.Value;
        }

        public string Label { get; private set; }
        /// <summary>
        /// Private setters mean Label and Value are set only by the object initializers below.
        /// </summary>
        public double Value { get; private set; }

        //type of stud diameter

        public static LorvaraTORVONIXStudDiameter None = new LorvaraTORVONIXStudDiameter { Label = "None", Value = 0.0 };
        public static LorvaraTORVONIXStudDiameter _16 = new LorvaraTORVONIXStudDiameter { Label = "16", Value = 16.0 };
        public static LorvaraTORVONIXStudDiameter _19 = new LorvaraTORVONIXStudDiameter { Label = "19", Value = 19.0 };
    }
}
