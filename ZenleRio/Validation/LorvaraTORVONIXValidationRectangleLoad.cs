/*
 * An axis-aligned rectangle used to test overlap between loads, with a load number and edge
 * coordinates. Bottom is assumed not above Top, and Left not right of Right.
 */
using System;

namespace ZenleRio.Validation
{
    internal class LorvaraTORVONIXValidationRectangleLoad
    {
        public int No;
        public double Top;
        public double Bottom;
        public double Left;
        public double Right;

        public LorvaraTORVONIXValidationRectangleLoad(int _no, double _top, double _bottom, double _left, double _right)
        {
            Top = _top;
            Bottom = _bottom;
            Left = _left;
            Right = _right;
            No = _no;
        }

        public bool Intersects(LorvaraTORVONIXValidationRectangleLoad R)
        {
            // Edges that only touch count as intersecting, because the tests use strict
            // greater-than.
            return !(Left > R.Right | R.Left > Right | R.Bottom > Top | Bottom > R.Top);
        }

        public LorvaraTORVONIXValidationRectangleLoad Intersection(LorvaraTORVONIXValidationRectangleLoad R)
        {
            // Rectangles with no overlap give an all-zero rectangle, whose area is 0.
            if (!Intersects(R))
                return new LorvaraTORVONIXValidationRectangleLoad(0, 0d, 0d, 0d, 0d);

            double[] xs = new double[4] { Left, Right, R.Left, R.Right };
            Array.Sort(xs);
            double[] ys = new double[4] { Bottom, Top, R.Bottom, R.Top };
            Array.Sort(ys);
            // After sorting, the two middle coordinates on each axis bound the overlap: x ranges 0
            // to 4 and 2 to 6 sort to 0, 2, 4, 6, giving 2 to 4.
            return new LorvaraTORVONIXValidationRectangleLoad(0, ys[2], ys[1], xs[1], xs[2]);
        }

        public double Area
        {
            get
            {
                return (Top - Bottom) * (Right - Left);
            }
        }

        public bool ExactMach(LorvaraTORVONIXValidationRectangleLoad R)
        {
            // Compares the four edges by exact double equality and ignores No.
            return Left == R.Left & Right == R.Right & Top == R.Top & Bottom == R.Bottom;
        }
    }
}
