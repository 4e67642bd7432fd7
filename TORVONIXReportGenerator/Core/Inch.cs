namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// A size in inches, written as "{value}in".
    /// </summary>
    public class Inch
    {
        public Inch(double value)
        {
            Value = value;
        }

        public double Value { get; }

        public override string ToString()
        {
            return Rdl.Format(Value) + "in";
        }
    }
}
