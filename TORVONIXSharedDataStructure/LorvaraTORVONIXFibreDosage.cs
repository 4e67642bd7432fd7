/*
 * Lists the fibre dosages a user can pick as shared instances and converts doubles both ways. A
 * stored double maps to its instance, and an instance casts back to its Value explicitly.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Fibre dosage options in kg/m³.
    /// </summary>
    public class LorvaraTORVONIXFibreDosage
    {
        public override string ToString()
        {
            return Label;
        }

        /// <summary>
        /// Uses exact double equality. 0 means no dosage (old mesh files store it) and gives null;
        /// any other unknown value throws NotSupportedException.
        /// </summary>
        public static implicit operator LorvaraTORVONIXFibreDosage(double value)
        {
            // Zero is checked before the known dosages, so a file saved with 0 loads as no
            // selection instead of failing. 30.0 returns _30, while a near value such as 30.5, or
            // any negative value, throws.
            if (value == 0)
            {
                return null;
            }
            else if (value == LorvaraTORVONIXFibreDosage._25.Value)
            {
                return LorvaraTORVONIXFibreDosage._25;
            }
            else if (value == LorvaraTORVONIXFibreDosage._30.Value)
            {
                return LorvaraTORVONIXFibreDosage._30;
            }
            else if (value == LorvaraTORVONIXFibreDosage._35.Value)
            {
                return LorvaraTORVONIXFibreDosage._35;
            }
            throw new NotSupportedException();
        }

        /// <summary>
        /// Needs an explicit cast: (double)_35 gives 35.0.
        /// </summary>
        public static explicit operator double(LorvaraTORVONIXFibreDosage value)
        {
            return value.Value;
        }

        public string Label { get; private set; }
        public double Value { get; private set; }

        public static LorvaraTORVONIXFibreDosage _25 = new LorvaraTORVONIXFibreDosage { Label = "25", Value = 25.0 };
        public static LorvaraTORVONIXFibreDosage _30 = new LorvaraTORVONIXFibreDosage { Label = "30", Value = 30.0 };
        public static LorvaraTORVONIXFibreDosage _35 = new LorvaraTORVONIXFibreDosage { Label = "35", Value = 35.0 };
    }
}
