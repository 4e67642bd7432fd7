// Stand-in for the outside GLib drawing library (GLib.Vector3): a 2-D point/vector; Z is carried but ignored.
using System;

namespace GLib
{
    public struct Vector3
    {
        private double m_X, m_Y, m_Z;
        // default(Vector3) must be valid, so the flag is stored inverted.
        private bool m_Invalid;

        public Vector3(double x, double y) : this(x, y, 0) { }

        public Vector3(double x, double y, double z)
        {
            m_X = x; m_Y = y; m_Z = z; m_Invalid = false;
        }

        public Vector3(bool valid)
        {
            m_X = 0; m_Y = 0; m_Z = 0; m_Invalid = !valid;
        }

        public double X { get { return m_X; } set { m_X = value; } }
        public double Y { get { return m_Y; } set { m_Y = value; } }
        public bool Valid { get { return !m_Invalid; } }

        public double Magnitude { get { return Math.Sqrt(m_X * m_X + m_Y * m_Y); } }

        /// <summary>Direction from this point to the other, radians in [0, 2π).</summary>
        public double AngleTo(Vector3 other)
        {
            return Angle(other - this);
        }

        public double Distance(Vector3 other)
        {
            return (other - this).Magnitude;
        }

        public static double Distance(Vector3 a, Vector3 b)
        {
            return a.Distance(b);
        }

        public static Vector3 SetPolar(double len, double rad)
        {
            return new Vector3(len * Math.Cos(rad), len * Math.Sin(rad));
        }

        /// <summary>Direction of the vector, radians in [0, 2π).</summary>
        public static double Angle(Vector3 v)
        {
            double a = Math.Atan2(v.Y, v.X);
            if (a < 0) a += 2 * Math.PI;
            if (a >= 2 * Math.PI) a -= 2 * Math.PI;
            return a;
        }

        /// <summary>Signed angle turning from a to b, radians in (-π, π].</summary>
        public static double Angle(Vector3 a, Vector3 b)
        {
            return Math.Atan2(a.X * b.Y - a.Y * b.X, a.X * b.X + a.Y * b.Y);
        }

        public static Vector3 operator +(Vector3 a, Vector3 b) { return new Vector3(a.X + b.X, a.Y + b.Y, a.m_Z + b.m_Z); }
        public static Vector3 operator -(Vector3 a, Vector3 b) { return new Vector3(a.X - b.X, a.Y - b.Y, a.m_Z - b.m_Z); }
        public static Vector3 operator *(Vector3 a, double s) { return new Vector3(a.X * s, a.Y * s, a.m_Z * s); }
        public static Vector3 operator /(Vector3 a, double s) { return new Vector3(a.X / s, a.Y / s, a.m_Z / s); }
    }
}
