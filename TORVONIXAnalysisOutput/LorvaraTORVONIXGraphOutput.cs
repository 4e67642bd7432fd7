using System.Collections.Generic;
using System.Linq;

namespace TORVONIXAnalysisOutput
{
    public class LorvaraTORVONIXGraphOutput
    {
        public List<double> Xi = new List<double>();
        public List<double> Yi = new List<double>();

        /// <summary>
        /// Every point goes into both lists together, so Xi and Yi stay index-aligned.
        /// </summary>
        public void Add(float x, float y)
        {
            Xi.Add(x);
            Yi.Add(y);
        }

        /// <summary>
        /// Find the Max of the Yi vals
        /// </summary>
        public double MaxY
        {
            // These extremes throw InvalidOperationException when no points have been added.
            get { return Yi.Max(); }
        }

        /// <summary>
        /// Find the Min of the Yi vals
        /// </summary>
        public double MinY
        {
            get { return Yi.Min(); }
        }

        /// <summary>
        /// Find the Max of the Xi vals
        /// </summary>
        public double MaxX
        {
            get { return Xi.Max(); }
        }

        /// <summary>
        /// Find the Min of the Xi vals
        /// </summary>
        public double MinX
        {
            get { return Xi.Min(); }
        }
    }
}
