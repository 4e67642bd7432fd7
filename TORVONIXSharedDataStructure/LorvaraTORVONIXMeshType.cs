/*
 * Maps the four standard fabric names to shared instances that carry a display label, the text the
 * engine expects and the mesh area used in calculations. Convert and the explicit casts both go
 * through the same chain of comparisons, and each name always returns the same static object, so
 * instances obtained this way can be compared by reference.
 */
using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Standard fabric types; PrisaviaValue is the text the engine's mesh_type expects.
    /// </summary>
    public class LorvaraTORVONIXMeshType
    {
        /// <summary>
        /// Looks up the shared instance by its text; unknown text throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXMeshType Convert(string prisaviaValue)
        {
            // The comparison is ordinal and case-sensitive, so "a142" or " A142" falls through to
            // the throw, as does null.
            if (LorvaraTORVONIXMeshType.A142.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXMeshType.A142;
            }
            else if (LorvaraTORVONIXMeshType.A193.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXMeshType.A193;
            }
            else if (LorvaraTORVONIXMeshType.A252.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXMeshType.A252;
            }
            else if (LorvaraTORVONIXMeshType.A393.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXMeshType.A393;
            }
            throw new NotSupportedException();
        }

        /// <summary>
        /// Explicit, so callers must cast; unknown text throws NotSupportedException just like
        /// Convert.
        /// </summary>
        public static explicit operator LorvaraTORVONIXMeshType(string value)
        {
            return Convert(value);
        }

        /// <summary>
        /// Gives the engine text, not Label; a null instance throws NullReferenceException.
        /// </summary>
        public static explicit operator string(LorvaraTORVONIXMeshType value)
        {
            return value.PrisaviaValue;
        }

        public override string ToString()
        {
            return Label;
        }

        public string Label { get; private set; }
        public string PrisaviaValue { get; private set; }

        /// <summary>
        /// Mesh area in mm² per metre width of one layer.
        /// </summary>
        public double AsDouble { get; private set; }

        /// <summary>
        /// Label and engine text are identical here, and AsDouble is the number in the name, e.g.
        /// A252 gives 252 mm² per metre.
        /// </summary>
        public static LorvaraTORVONIXMeshType A142 = new LorvaraTORVONIXMeshType { Label = "A142", PrisaviaValue = "A142", AsDouble = 142 };
        public static LorvaraTORVONIXMeshType A193 = new LorvaraTORVONIXMeshType { Label = "A193", PrisaviaValue = "A193", AsDouble = 193 };
        public static LorvaraTORVONIXMeshType A252 = new LorvaraTORVONIXMeshType { Label = "A252", PrisaviaValue = "A252", AsDouble = 252 };
        public static LorvaraTORVONIXMeshType A393 = new LorvaraTORVONIXMeshType { Label = "A393", PrisaviaValue = "A393", AsDouble = 393 };
    }
}
