/*
 * Holds the chosen profile's name, grade, thickness and shuttering option; GetProfileDepth looks
 * up the depth by Name.
 */
using TORVONIXShared.DataStructure;

namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXProfileData
    {
        public string Name { get; set; }
        public string Grade { get; set; }
        public double Thk { get; set; }
        public LorvaraTORVONIXPermanentShuttering PermanentShuttering { get; set; }
    }
}
