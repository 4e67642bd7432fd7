using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Mesh layers; the engine treats 1 as a single layer and any other value as double.
    /// </summary>
    public class LorvaraTORVONIXMeshLayer
    {
        /// <summary>
        /// Returns the shared instance with this value; any other value throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXMeshLayer Convert(int prisaviaValue)
        {
            if (LorvaraTORVONIXMeshLayer.Single.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXMeshLayer.Single;
            }
            else if (LorvaraTORVONIXMeshLayer.Double.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXMeshLayer.Double;
            }
            throw new NotSupportedException();
        }

        public static implicit operator LorvaraTORVONIXMeshLayer(int value)
        {
            return Convert(value);
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        public static LorvaraTORVONIXMeshLayer Single = new LorvaraTORVONIXMeshLayer { Label = "Single", PrisaviaValue = 1 };
        public static LorvaraTORVONIXMeshLayer Double = new LorvaraTORVONIXMeshLayer { Label = "Double", PrisaviaValue = 2 };
    }
}
