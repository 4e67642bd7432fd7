// Stand-in for the lorvara_EC_CommonLib library
// (lorvara_EC_CommonLib.lorvaraEurocodeSupportCalcs.lorvara_cls_SimpleBeamEquations), which cannot
// be had: construction-stage forces of a simply supported deck span.
using System;

namespace lorvara_EC_CommonLib.lorvaraEurocodeSupportCalcs
{
    public class lorvara_cls_SimpleBeamEquations
    {
        private const double PatchLength = 3.0;

        /// <summary>
        /// Simply supported span under gamma_G*Gk + gamma_Q*(Qk1b + Qk1c) over the whole span plus
        /// gamma_Q*Qk1a over a 3 m patch (the whole span when leff is 3 m or less). Arrangement 1
        /// puts the patch at midspan (M1, R1), arrangement 2 against the left support (M2, R2).
        /// leff in m, E in N/m2, I in m4, loads in N/m; moments in Nm, reactions in N, defl in m
        /// under gamma_G*Gk + gamma_Q*Qk1c.
        /// </summary>
        public void calcForces_comdek_unpropped_simply_supported_span(double leff, double nospans, double E, double I,
            double gamma_G, double gamma_Q, double Gk, double Qk1a, double Qk1b, double Qk1c,
            ref double M1, ref double M2, ref double R1, ref double R2, ref double defl)
        {
            double L = leff;
            double w = gamma_G * Gk + gamma_Q * (Qk1b + Qk1c);
            double p = gamma_Q * Qk1a;
            double c = Math.Min(PatchLength, L);

            // arrangement 1: patch centred on the span
            double a1 = (L - c) / 2.0;
            Forces(L, w, p, a1, a1 + c, out M1, out R1);
            // arrangement 2: patch against the support
            Forces(L, w, p, 0.0, c, out M2, out R2);

            double wd = gamma_G * Gk + gamma_Q * Qk1c;
            defl = 5.0 / 384.0 * wd * Math.Pow(L, 4) / (E * I);
        }

        // Largest sagging moment and the larger reaction of a simple span under a UDL w and a patch
        // p over [a, b].
        private static void Forces(double L, double w, double p, double a, double b, out double Mmax, out double Rmax)
        {
            double c = b - a;
            double Rl = w * L / 2.0 + (L > 0 ? p * c * (L - (a + b) / 2.0) / L : 0.0);
            double Rr = w * L + p * c - Rl;
            Rmax = Math.Max(Rl, Rr);
            Mmax = 0.0;
            const int n = 1000;
            for (int i = 0; i <= n; i++)
            {
                double x = L * i / n;
                double xp = Math.Min(Math.Max(x, a), b);
                double m = Rl * x - w * x * x / 2.0 - p * (xp - a) * (x - (xp + a) / 2.0);
                if (m > Mmax) Mmax = m;
            }
        }
    }
}
