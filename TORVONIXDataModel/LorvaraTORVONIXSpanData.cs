/*
 * Holds span geometry and propping choices. SpanLength2 matters only for DOUBLESPAN; IsEqualSpan
 * compares the two lengths directly and does not read EqualSpans.
 */
using TORVONIXShared.DataStructure;

namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXSpanData
    {
        public LorvaraTORVONIXSpanType SpanType { get; set; }
        public double SpanLength1 { get; set; }
        public double SpanLength2 { get; set; }
        public double SupportWidth { get; set; }
        public double DeckPropWidth { get; set; }
        public LorvaraTORVONIXDeckProppingNumber DeckProppingNumber { get; set; }
        public bool EqualSpans { get; set; }
    }
}
