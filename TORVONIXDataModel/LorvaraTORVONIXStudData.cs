/*
 * Holds stud settings: an account option, a diameter and a count; a diameter of None makes
 * IsStudApplicable false.
 */
using TORVONIXShared.DataStructure;

namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXStudData
    {
        public LorvaraTORVONIXAccountForStud StudAccount { get; set; }
        public LorvaraTORVONIXStudDiameter Diameter { get; set; }
        public int Num { get; set; }
    }
}
