using System;

namespace TORVONIXShared.DataStructure
{
    /// <summary>
    /// Numbered 0 to 2 with Single at 0, unlike LorvaraTORVONIXSpanType where Single is 1, so values
    /// from the two types must not be mixed up.
    /// </summary>
    public class LorvaraTORVONIXSlabContinuity
    {
        public override string ToString()
        {
            return Label;
        }

        /// <summary>
        /// Only 0, 1 and 2 are accepted; any other value throws NotSupportedException.
        /// </summary>
        public static LorvaraTORVONIXSlabContinuity Convert(int prisaviaValue)
        {
            if (LorvaraTORVONIXSlabContinuity.SINGLESPAN.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXSlabContinuity.SINGLESPAN;
            }
            else if (LorvaraTORVONIXSlabContinuity.ENDSPAN.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXSlabContinuity.ENDSPAN;
            }
            else if (LorvaraTORVONIXSlabContinuity.INTERNALSPAN.PrisaviaValue == prisaviaValue)
            {
                return LorvaraTORVONIXSlabContinuity.INTERNALSPAN;
            }
            throw new NotSupportedException();
        }

        /// <summary>
        /// There is no conversion back to int, so callers read PrisaviaValue to store a value.
        /// </summary>
        public static implicit operator LorvaraTORVONIXSlabContinuity(int value)
        {
            return Convert(value);
        }

        public string Label { get; private set; }
        public int PrisaviaValue { get; private set; }

        /// <summary>
        /// Where this property is relevant to single or multi-span, this is a description that can be shown to the user in a tooltip to explain the consequence of this selection.
        /// </summary>
        public string Tooltip { get; private set; }

        public static LorvaraTORVONIXSlabContinuity SINGLESPAN = new LorvaraTORVONIXSlabContinuity { Label = "Single", PrisaviaValue = 0, Tooltip = "todo" };
        public static LorvaraTORVONIXSlabContinuity ENDSPAN = new LorvaraTORVONIXSlabContinuity { Label = "End", PrisaviaValue = 1, Tooltip="todo" };
        public static LorvaraTORVONIXSlabContinuity INTERNALSPAN = new LorvaraTORVONIXSlabContinuity { Label = "Internal", PrisaviaValue = 2, Tooltip = "todo" };
    }
}
