/*
 * Represents a yes/no choice as one of two shared instances, each pairing a display label with a
 * bool. Convert compares the incoming bool against each instance's PrisaviaValue and returns the
 * matching static instance. The two implicit operators call into PrisaviaValue and Convert, so
 * code can pass bools and instances interchangeably.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    public class LorvaraTORVONIXPermanentShuttering
    {
        /// <summary>
        /// String formatting of an instance shows "Yes" or "No" rather than the type name.
        /// </summary>
        public override string ToString()
        {
            return Label;
        }

        /// <summary>
        /// Both bool values are covered, so the throw after the checks cannot be reached while Yes
        /// and No keep opposite PrisaviaValues.
        /// </summary>
        public static LorvaraTORVONIXPermanentShuttering Convert(bool prisaviaValue)
        {
            if (LorvaraTORVONIXPermanentShuttering.Yes.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXPermanentShuttering.Yes;
            }
            else if (LorvaraTORVONIXPermanentShuttering.No.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXPermanentShuttering.No;
            }
            throw new NotSupportedException();
        }

        /// <summary>
        /// Lets an instance be tested directly as a condition, reading its stored bool.
        /// </summary>
        public static implicit operator bool(LorvaraTORVONIXPermanentShuttering value)
        {
            return value.PrisaviaValue;
        }

        /// <summary>
        /// Assigning true yields the very object held in Yes, so reference comparisons against Yes
        /// and No hold after conversion.
        /// </summary>
        public static implicit operator LorvaraTORVONIXPermanentShuttering(bool value)
        {
            return Convert(value);
        }

        public string Label { get; private set; }

        public static LorvaraTORVONIXPermanentShuttering Yes = new LorvaraTORVONIXPermanentShuttering { Label = "Yes", PrisaviaValue = true };
        public static LorvaraTORVONIXPermanentShuttering No = new LorvaraTORVONIXPermanentShuttering { Label = "No", PrisaviaValue = false };

        public bool PrisaviaValue { get; private set; }
    }
}
