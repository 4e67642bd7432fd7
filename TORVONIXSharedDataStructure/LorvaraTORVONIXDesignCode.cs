using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Design standard; the engine takes 0 for BS 5950 and 1 for the Eurocodes.
    /// </summary>
    public class LorvaraTORVONIXDesignCode
    {
        /// <summary>
        /// Returns the shared instance with this value; any other value throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXDesignCode Convert(int prisaviaValue)
        {
            if (LorvaraTORVONIXDesignCode.BS5950.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXDesignCode.BS5950;
            }
            else if (LorvaraTORVONIXDesignCode.Eurocode.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXDesignCode.Eurocode;
            }
            throw new NotSupportedException();
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        public static LorvaraTORVONIXDesignCode BS5950 = new LorvaraTORVONIXDesignCode { Label = "BS 5950", PrisaviaValue = 0 };
        public static LorvaraTORVONIXDesignCode Eurocode = new LorvaraTORVONIXDesignCode { Label = "Eurocode", PrisaviaValue = 1 };
    }
}
