namespace TORVONIXReportGenerator.Core
{
    /// <summary>
    /// A size in points, written as "{value}pt".
    /// </summary>
    public class Point
    {
        public Point(double value)
        {
            Value = value;
        }

        public double Value { get; }

        public override string ToString()
        {
            return Rdl.Format(Value) + "pt";
        }
    }
}
