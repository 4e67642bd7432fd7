/*
 * Holds the default, bounds, unit and validation name of one named field.
 */
namespace TORVONIXDataResources
{
    public class LorvaraTORVONIXDoubleRange
    {
        public string Field;

        /// <summary>
        /// Each value stays null when the source gives none.
        /// </summary>
        public double? Default;
        public double? Min;
        public double? Max;
        public double? TypMin;
        public double? TypMax;
        public double? MinEq;
        public double? MaxEq { get; set; }
        public string Unit;
        public string ValidationName { set; get; }
        
        public LorvaraTORVONIXDoubleRange(string field)
        {
            Field = field;
        }
    }
}
