using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Program version passed to the engine's curVersion, which accepts 0 to 5 or 99.
    /// </summary>
    public class LorvaraTORVONIXCurVersion
    {
        /// <summary>
        /// Returns the shared instance with this value; any other value throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXCurVersion Convert(int prisaviaValue)
        {
            if (LorvaraTORVONIXCurVersion.TORVONIX.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXCurVersion.TORVONIX;
            }
            throw new NotSupportedException();
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        public static LorvaraTORVONIXCurVersion TORVONIX = new LorvaraTORVONIXCurVersion { Label = "TORVONIX", PrisaviaValue = 99 };
    }
}
