/*
 * Holds slab loading inputs as plain settable doubles: imposed load, ceiling services, finishes,
 * partitions, screed depth and density, and construction load.
 */
namespace TORVONIXDataModel
{
    public class LorvaraCMFUDLLoadingData
    {
        public double ImposedLoad { get; set; }
        public double CeilingServices { get; set; }
        public double Finishes { get; set; }
        public double Partitions { get; set; }
        public double ScreedDepth { get; set; }
        public double ScreedDensity { get; set; }
        public double ConstLoad { get; set; }
    }
}
