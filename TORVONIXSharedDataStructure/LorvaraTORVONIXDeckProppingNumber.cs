/*
 * Offers three choices for temporary propping, no props, one prop or two props, as shared
 * instances. Each pairs a display Label with the integer the engine expects, and Convert or the
 * implicit conversion turns a stored integer back into its instance.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Number of temporary props per span during construction; the engine uses PrisaviaValue + 1 bays.
    /// </summary>
    public class LorvaraTORVONIXDeckProppingNumber
    {
        /// <summary>
        /// Returns the shared instance with this value; any other value throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXDeckProppingNumber Convert(int prisaviaValue)
        {
            // Checks 0, 1 and 2 in turn; any other count, such as 3 or -1, reaches the throw.
            if (LorvaraTORVONIXDeckProppingNumber.NOPROPS.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXDeckProppingNumber.NOPROPS;
            }
            else if (LorvaraTORVONIXDeckProppingNumber.ONEPROPS.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXDeckProppingNumber.ONEPROPS;
            }
            else if (LorvaraTORVONIXDeckProppingNumber.TWOPROPS.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXDeckProppingNumber.TWOPROPS;
            }
            throw new NotSupportedException();
        }

        /// <summary>
        /// Makes a plain int assignable to this type. With the bay rule above, TWOPROPS (2) gives 3
        /// bays and NOPROPS (0) gives 1.
        /// </summary>
        public static implicit operator LorvaraTORVONIXDeckProppingNumber(int value)
        {
            return Convert(value);
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        /// <summary>
        /// The Labels are written out rather than built from the number, so one prop reads "1 Prop"
        /// and two read "2 Props".
        /// </summary>
        public static LorvaraTORVONIXDeckProppingNumber NOPROPS = new LorvaraTORVONIXDeckProppingNumber { Label = "No Props", PrisaviaValue = 0 };
        public static LorvaraTORVONIXDeckProppingNumber ONEPROPS = new LorvaraTORVONIXDeckProppingNumber { Label = "1 Prop", PrisaviaValue = 1 };
        public static LorvaraTORVONIXDeckProppingNumber TWOPROPS = new LorvaraTORVONIXDeckProppingNumber { Label = "2 Props", PrisaviaValue = 2 };
    }
}
