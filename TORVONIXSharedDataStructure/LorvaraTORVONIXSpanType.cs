using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Numbered 1 to 3, so 0 is not a valid span type and throws; LorvaraTORVONIXSlabContinuity starts
    /// at 0 instead.
    /// </summary>
    public class LorvaraTORVONIXSpanType
    {
        /// <summary>
        /// Throws NotSupportedException for anything outside 1 to 3, including a default 0 from an
        /// unset field.
        /// </summary>
        public static LorvaraTORVONIXSpanType Convert(int prisaviaValue)
        {
            if (LorvaraTORVONIXSpanType.SINGLESPAN.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXSpanType.SINGLESPAN;
            }
            else if (LorvaraTORVONIXSpanType.DOUBLESPAN.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXSpanType.DOUBLESPAN;
            }
            else if (LorvaraTORVONIXSpanType.MULTISPAN.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXSpanType.MULTISPAN;
            }
            throw new NotSupportedException();
        }

        /// <summary>
        /// One-way only; read PrisaviaValue to get the stored number.
        /// </summary>
        public static implicit operator LorvaraTORVONIXSpanType(int value)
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
        /// Where this property is relevant to single or multi-span, this is a description that can be shown to the user in a tooltip to explain the consequence of this selection.
        /// </summary>
        public string Tooltip { get; private set; }

        public static LorvaraTORVONIXSpanType SINGLESPAN = new LorvaraTORVONIXSpanType { Label = "Single", PrisaviaValue = 1, Tooltip = "todo" };
        public static LorvaraTORVONIXSpanType DOUBLESPAN = new LorvaraTORVONIXSpanType { Label = "Double", PrisaviaValue = 2, Tooltip = "todo" };
        public static LorvaraTORVONIXSpanType MULTISPAN = new LorvaraTORVONIXSpanType { Label = "Multi-span", PrisaviaValue = 3, Tooltip = "todo" };
    }
}
