/*
 * Holds slab concrete inputs: dry and wet density, depth, modular ratio, type, grade and
 * continuity. Continuity applies only under Eurocode, according to IsSlabContinuityApplicable.
 */
using TORVONIXShared.DataStructure;

namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXSlabData
    {
        public double DryDensity { get; set; }
        public double WetDensity { get; set; }
        public double Depth { get; set; }
        public double ModularRatio { get; set; }
        public LorvaraTORVONIXConcreteType ConcreteType { get; set; }
        public LorvaraTORVONIXConcreteGrade ConcreteGrade { get; set; }
        public LorvaraTORVONIXSlabContinuity Continuity { get; set; }
    }
}
