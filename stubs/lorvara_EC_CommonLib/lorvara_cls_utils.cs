// Stand-in for the lorvara_EC_CommonLib library
// (lorvara_EC_CommonLib.lorvaraEurocodeSupportCalcs.lorvara_cls_utils), which cannot be had:
// array minimum, governing value of five, and linear interpolation.
using System;

namespace lorvara_EC_CommonLib.lorvaraEurocodeSupportCalcs
{
    public class lorvara_cls_utils
    {
        public double get_minimum_of_array(double[] a)
        {
            return get_minimum_of_array(a, 0, a.Length - 1);
        }

        /// <summary>Minimum over the inclusive index range i0..i1.</summary>
        public double get_minimum_of_array(double[] a, int i0, int i1)
        {
            double min = a[i0];
            for (int i = i0 + 1; i <= i1; i++)
                if (a[i] < min) min = a[i];
            return min;
        }

        /// <summary>Smallest of the five values; idx is set to the argument (1..5) that governs.</summary>
        public double MIN5(ref int idx, double v1, double v2, double v3, double v4, double v5)
        {
            double[] v = { v1, v2, v3, v4, v5 };
            idx = 1;
            for (int i = 1; i < 5; i++)
                if (v[i] < v[idx - 1]) idx = i + 1;
            return v[idx - 1];
        }

        /// <summary>Largest of the five values; idx is set to the argument (1..5) that governs.</summary>
        public double MAX5(ref int idx, double v1, double v2, double v3, double v4, double v5)
        {
            double[] v = { v1, v2, v3, v4, v5 };
            idx = 1;
            for (int i = 1; i < 5; i++)
                if (v[i] > v[idx - 1]) idx = i + 1;
            return v[idx - 1];
        }

        /// <summary>
        /// Linear interpolation of ys against xs (ascending) at x; outside the range of xs the end
        /// value is returned. Both arrays are indexed from their lower bound over the shorter length.
        /// </summary>
        public void SimpleInterpolation(double x, Array xs, Array ys, ref double y)
        {
            int lo = xs.GetLowerBound(0);
            int n = Math.Min(xs.Length, ys.Length);
            if (n == 0) { y = 0; return; }
            int ylo = ys.GetLowerBound(0);
            if (x < Value(xs, lo)) { y = Value(ys, ylo); return; }
            if (x >= Value(xs, lo + n - 1)) { y = Value(ys, ylo + n - 1); return; }
            for (int i = 1; i < n; i++)
            {
                double x1 = Value(xs, lo + i);
                if (x <= x1)
                {
                    double x0 = Value(xs, lo + i - 1);
                    double y0 = Value(ys, ylo + i - 1), y1 = Value(ys, ylo + i);
                    y = x1 == x0 ? y1 : y0 + (y1 - y0) * (x - x0) / (x1 - x0);
                    return;
                }
            }
            y = Value(ys, ylo + n - 1);
        }

        private static double Value(Array a, int i)
        {
            object o = a.GetValue(i);
            return o == null ? 0.0 : Convert.ToDouble(o);
        }
    }
}
