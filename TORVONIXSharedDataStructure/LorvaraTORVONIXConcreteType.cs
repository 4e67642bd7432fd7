using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Concrete type; the engine takes 0 for normal weight and 1 for light weight.
    /// </summary>
    public class LorvaraTORVONIXConcreteType
    {
        /// <summary>
        /// Returns the shared instance with this value; any other value throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXConcreteType Convert(int prisaviaValue)
        {
            if (LorvaraTORVONIXConcreteType.NWC.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXConcreteType.NWC;
            }
            else if (LorvaraTORVONIXConcreteType.LWC.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXConcreteType.LWC;
            }
            throw new NotSupportedException();
        }

        public static implicit operator LorvaraTORVONIXConcreteType(int value)
        {
            return Convert(value);
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        public static LorvaraTORVONIXConcreteType NWC = new LorvaraTORVONIXConcreteType { Label = "Normal Weight", PrisaviaValue = 0 };
        public static LorvaraTORVONIXConcreteType LWC = new LorvaraTORVONIXConcreteType { Label = "Light Weight", PrisaviaValue = 1 };
    }
}
