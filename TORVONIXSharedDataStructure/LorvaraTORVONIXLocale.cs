using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Locale of the design; the engine takes 1 for the UK.
    /// </summary>
    public class LorvaraTORVONIXLocale
    {
        /// <summary>
        /// Returns the shared instance with this value; any other value throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXLocale Convert(int prisaviaValue)
        {
            if (LorvaraTORVONIXLocale.UK.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXLocale.UK;
            }
            throw new NotSupportedException();
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        public static LorvaraTORVONIXLocale UK = new LorvaraTORVONIXLocale { Label = "UK", PrisaviaValue = 1 };
    }
}
