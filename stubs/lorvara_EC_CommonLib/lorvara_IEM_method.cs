// Stand-in for the lorvara_EC_CommonLib library
// (lorvara_EC_CommonLib.lorvaraEurocodeSupportCalcs.lorvara_IEM_method), which cannot be had:
// a three-span continuous beam solved by the force method, with the sagging stiffness EIsag and,
// in hogging regions, EIhog = EIhog_noshear * (EIhog_k + EIhog_m * V / FvRd) iterated on the
// support shear V.
using System;

namespace lorvara_EC_CommonLib.lorvaraEurocodeSupportCalcs
{
    /// <summary>
    /// Result layout: index 0 is x = 0; span k (1..3) occupies indices 500(k-1)+1 .. 500k, its local
    /// point 1 on the left support and point 500 on the right support (length 1501).
    /// Units: spans and positions in m, loads in N/m, EI in Nm2, FvRd in N/m. Outputs: deflection in
    /// m (downward negative), moment in Nm/m (sagging negative, hogging positive), shear in N/m as the
    /// slope of that moment (so an end reaction reads negative at a left end and positive at a right end).
    /// </summary>
    public class lorvara_IEM_method
    {
        public double EIhog_k;
        public double EIhog_m;
        public double EIhog_noshear;
        public double EIsag;
        public double FvRd;

        private const int PointsPerSpan = 500;
        private const int Size = 3 * PointsPerSpan + 1;
        private const double ShearTolerance = 5.0;
        private const int MaxIterations = 100;

        private readonly double[] _x = new double[Size];

        public double get_coordinate_at_indx_position(int idx)
        {
            if (idx < 0) idx = 0;
            if (idx >= Size) idx = Size - 1;
            return _x[idx];
        }

        public void main(double L1, double L2, double L3, double w1, double w2, double w3, double wpatch,
            double xpatch_start, double xpatch_end, ref double[] defl, ref double[] shear, ref double[] moment)
        {
            double[] L = { L1, L2, L3 };
            double[] w = { w1, w2, w3 };
            double[] start = { 0.0, L1, L1 + L2 };
            double[] m0 = new double[Size], v0 = new double[Size];
            double[][] mu = { new double[Size], new double[Size] };   // unit support-moment diagrams
            double[][] vu = { new double[Size], new double[Size] };
            double[] local = new double[Size];
            int[] spanOf = new int[Size];

            for (int k = 0; k < 3; k++)
            {
                for (int j = 1; j <= PointsPerSpan; j++)
                {
                    int idx = PointsPerSpan * k + j;
                    double xl = L[k] * (j - 1) / (PointsPerSpan - 1);
                    local[idx] = xl;
                    spanOf[idx] = k;
                    _x[idx] = start[k] + xl;
                    SimpleSpan(L[k], w[k], wpatch, xpatch_start - start[k], xpatch_end - start[k], xl, out m0[idx], out v0[idx]);
                    // support 1 lies between spans 1 and 2, support 2 between spans 2 and 3
                    for (int s = 0; s < 2; s++)
                    {
                        if (k == s && L[k] > 0) { mu[s][idx] = xl / L[k]; vu[s][idx] = 1.0 / L[k]; }
                        else if (k == s + 1 && L[k] > 0) { mu[s][idx] = 1.0 - xl / L[k]; vu[s][idx] = -1.0 / L[k]; }
                    }
                }
            }
            _x[0] = 0.0; m0[0] = m0[1]; v0[0] = v0[1]; spanOf[0] = 0;

            bool[] active = { L1 > 0 && L2 > 0, L2 > 0 && L3 > 0 };
            double[] X = new double[2];
            double[] EI = new double[Size];
            double[] M = new double[Size], V = new double[Size];
            double[] Vsup = new double[2];
            double[] VsupPrev = { double.MaxValue, double.MaxValue };
            for (int i = 0; i < Size; i++) EI[i] = EIsag;

            for (int iter = 0; iter < MaxIterations; iter++)
            {
                Solve(L, spanOf, m0, mu, EI, active, X);
                for (int i = 0; i < Size; i++)
                {
                    M[i] = m0[i] + X[0] * mu[0][i] + X[1] * mu[1][i];
                    V[i] = v0[i] + X[0] * vu[0][i] + X[1] * vu[1][i];
                }
                for (int s = 0; s < 2; s++)
                    Vsup[s] = active[s] ? Math.Max(Math.Abs(V[PointsPerSpan * (s + 1)]), Math.Abs(V[PointsPerSpan * (s + 1) + 1])) : 0.0;

                double[] EIhog = { HogStiffness(Vsup[0]), HogStiffness(Vsup[1]) };
                bool changed = false;
                for (int i = 1; i < Size; i++)
                {
                    double ei = EIsag;
                    if (M[i] < 0)
                    {
                        // hogging: the stiffness of the nearer internal support region
                        int k = spanOf[i];
                        int s = Math.Min(Math.Max(local[i] <= L[k] / 2.0 ? k - 1 : k, 0), 1);
                        if (!active[s]) s = 1 - s;
                        if (active[s]) ei = EIhog[s];
                    }
                    if (ei != EI[i]) { changed = true; EI[i] = ei; }
                }
                EI[0] = EI[1];
                bool converged = Math.Abs(Vsup[0] - VsupPrev[0]) <= ShearTolerance && Math.Abs(Vsup[1] - VsupPrev[1]) <= ShearTolerance;
                VsupPrev[0] = Vsup[0]; VsupPrev[1] = Vsup[1];
                if (!changed || converged && iter > 0) break;
            }

            moment = new double[Size];
            shear = new double[Size];
            defl = new double[Size];
            for (int i = 0; i < Size; i++)
            {
                moment[i] = -M[i];
                shear[i] = -V[i];
            }
            // deflection of each span from its curvature M/EI, zero at both supports
            for (int k = 0; k < 3; k++)
            {
                int i0 = PointsPerSpan * k + 1;
                if (L[k] <= 0) continue;
                double dx = L[k] / (PointsPerSpan - 1);
                double[] slope = new double[PointsPerSpan];
                double[] y = new double[PointsPerSpan];
                for (int j = 1; j < PointsPerSpan; j++)
                    slope[j] = slope[j - 1] + (M[i0 + j - 1] / EI[i0 + j - 1] + M[i0 + j] / EI[i0 + j]) / 2.0 * dx;
                for (int j = 1; j < PointsPerSpan; j++)
                    y[j] = y[j - 1] + (slope[j - 1] + slope[j]) / 2.0 * dx;
                double c = y[PointsPerSpan - 1] / L[k];
                for (int j = 0; j < PointsPerSpan; j++)
                    defl[i0 + j] = y[j] - c * dx * j;
            }
            defl[0] = defl[1];
        }

        private double HogStiffness(double Vsupport)
        {
            double factor = EIhog_k + (FvRd > 0 ? EIhog_m * Vsupport / FvRd : 0.0);
            return EIhog_noshear * Math.Max(0.1, factor);
        }

        // Moment and shear of a simply supported span under w plus a patch p over local [a, b].
        private static void SimpleSpan(double L, double w, double p, double a, double b, double x, out double m, out double v)
        {
            m = 0; v = 0;
            if (L <= 0) return;
            m = w * x * (L - x) / 2.0;
            v = w * (L / 2.0 - x);
            a = Math.Max(a, 0.0);
            b = Math.Min(b, L);
            if (b > a && p != 0)
            {
                double Rl = p * (b - a) * (L - (a + b) / 2.0) / L;
                double xp = Math.Min(Math.Max(x, a), b);
                m += Rl * x - p * (xp - a) * (x - (xp + a) / 2.0);
                v += Rl - p * (xp - a);
            }
        }

        // Compatibility at the active internal supports: sum of integral(mu_i * M / EI) = 0.
        private static void Solve(double[] L, int[] spanOf, double[] m0, double[][] mu, double[] EI, bool[] active, double[] X)
        {
            double[,] d = new double[2, 2];
            double[] r = new double[2];
            for (int k = 0; k < 3; k++)
            {
                if (L[k] <= 0) continue;
                double dx = L[k] / (PointsPerSpan - 1);
                for (int j = 1; j <= PointsPerSpan; j++)
                {
                    int i = PointsPerSpan * k + j;
                    double wt = (j == 1 || j == PointsPerSpan) ? dx / 2.0 : dx;
                    for (int s = 0; s < 2; s++)
                    {
                        r[s] += mu[s][i] * m0[i] / EI[i] * wt;
                        for (int t = 0; t < 2; t++)
                            d[s, t] += mu[s][i] * mu[t][i] / EI[i] * wt;
                    }
                }
            }
            X[0] = 0; X[1] = 0;
            if (active[0] && active[1])
            {
                double det = d[0, 0] * d[1, 1] - d[0, 1] * d[1, 0];
                X[0] = (-r[0] * d[1, 1] + r[1] * d[0, 1]) / det;
                X[1] = (-r[1] * d[0, 0] + r[0] * d[1, 0]) / det;
            }
            else if (active[0])
                X[0] = -r[0] / d[0, 0];
            else if (active[1])
                X[1] = -r[1] / d[1, 1];
        }
    }
}
