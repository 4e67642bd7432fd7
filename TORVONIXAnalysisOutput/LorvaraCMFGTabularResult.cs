/*
 * Plain data holder for one tabular result row of four double values.
 */
namespace TORVONIXAnalysisOutput
{
    public class LorvaraCMFGTabularResult
    {
        public double Dis { get; set; }
        public double Mom { get; set; }
        public double Shear { get; set; }
        public double Def { get; set; }
    }
}
