/*
 * Holds one bar's diameter, yield and axis distance; a diameter of None makes IsBarApplicable
 * return false.
 */
using TORVONIXShared.DataStructure;

namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXBarData
    {
        public LorvaraTORVONIXBarDiameter Diameter { get; set; }
        public double Yield { get; set; }
        public double AxisDistance { get; set; }
    }
}
