/*
 * Wraps a bool as one of two labelled shared instances, Yes for true and No for false, so a
 * setting can show a label and still convert freely to and from bool. Conversions in both
 * directions hand back these same two instances, so two values for the same flag are always the
 * same object.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// One of two fixed instances saying whether shear studs are taken into account.
    /// </summary>
    public class LorvaraTORVONIXAccountForStud
    {
        public override string ToString()
        {
            return Label;
        }

        /// <summary>
        /// Compares the flag with each instance's PrisaviaValue in turn, so true returns Yes and
        /// false returns No.
        /// </summary>
        public static LorvaraTORVONIXAccountForStud Convert(bool prisaviaValue)
        {
            if (LorvaraTORVONIXAccountForStud.Yes.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXAccountForStud.Yes;
            }
            else if (LorvaraTORVONIXAccountForStud.No.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXAccountForStud.No;
            }
            throw new NotSupportedException();
        }

        public static implicit operator bool(LorvaraTORVONIXAccountForStud value)
        {
            return value.PrisaviaValue;
        }

        public static implicit operator LorvaraTORVONIXAccountForStud(bool value)
        {
            return Convert(value);
        }

        public string Label { get; private set; }

        /// <summary>
        /// Label is the text ToString returns, so a bound control shows "Yes" or "No".
        /// </summary>
        public static LorvaraTORVONIXAccountForStud Yes = new LorvaraTORVONIXAccountForStud { Label = "Yes", PrisaviaValue = true };
        public static LorvaraTORVONIXAccountForStud No = new LorvaraTORVONIXAccountForStud { Label = "No", PrisaviaValue = false };

        public bool PrisaviaValue { get; private set; }
    }
}
