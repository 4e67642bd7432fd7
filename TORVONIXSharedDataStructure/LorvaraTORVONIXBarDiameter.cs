/*
 * Lists the allowed reinforcing bar diameters as shared instances, each pairing a display Label
 * with its numeric Value, and turns a stored double back into the matching instance. A value read
 * from the model converts implicitly, so assigning a diameter outside the list, for example 14.0,
 * throws NotSupportedException at the assignment.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Bar diameter options in mm, in which None is stored as 0.0.
    /// </summary>
    public class LorvaraTORVONIXBarDiameter
    {
        public override string ToString()
        {
            return Label;
        }

        /// <summary>
        /// Uses exact double equality against each instance; any other value throws
        /// NotSupportedException.
        /// </summary>
        public static implicit operator LorvaraTORVONIXBarDiameter(double value)
        {
            // Builds the candidate array on each call and checks None first, then the sizes in
            // ascending order. Every Value differs, so at most one instance can match: 16.0
            // returns _16, whose Label is "16".
            foreach (LorvaraTORVONIXBarDiameter diameter in new LorvaraTORVONIXBarDiameter[] { None, _6, _8, _10, _12, _16, _20, _25, _32 })
            {
                if (value == diameter.Value)
                {
                    return diameter;
                }
            }
            throw new NotSupportedException();
        }

        public string Label { get; private set; }
        public double Value { get; private set; }

        //type of bar diameter

        public static LorvaraTORVONIXBarDiameter None = new LorvaraTORVONIXBarDiameter { Label = "None", Value = 0.0 };
        /// <summary>
        /// Each Label is the Value written without decimals, so ToString gives "6" for 6.0.
        /// </summary>
        public static LorvaraTORVONIXBarDiameter _6 = new LorvaraTORVONIXBarDiameter { Label = "6", Value = 6.0 };
        public static LorvaraTORVONIXBarDiameter _8 = new LorvaraTORVONIXBarDiameter { Label = "8", Value = 8.0 };
        public static LorvaraTORVONIXBarDiameter _10 = new LorvaraTORVONIXBarDiameter { Label = "10", Value = 10.0 };
        public static LorvaraTORVONIXBarDiameter _12 = new LorvaraTORVONIXBarDiameter { Label = "12", Value = 12.0 };
        public static LorvaraTORVONIXBarDiameter _16 = new LorvaraTORVONIXBarDiameter { Label = "16", Value = 16.0 };
        public static LorvaraTORVONIXBarDiameter _20 = new LorvaraTORVONIXBarDiameter { Label = "20", Value = 20.0 };
        public static LorvaraTORVONIXBarDiameter _25 = new LorvaraTORVONIXBarDiameter { Label = "25", Value = 25.0 };
        public static LorvaraTORVONIXBarDiameter _32 = new LorvaraTORVONIXBarDiameter { Label = "32", Value = 32.0 };
    }
}
