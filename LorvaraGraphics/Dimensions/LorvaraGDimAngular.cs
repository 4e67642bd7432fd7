/*
 * Draws an angular dimension between two lines given by two points each: an arc of Radius around
 * their intersection, an arrow at each arc end, and a text that can show the swept angle in
 * degrees. Update discards all children and rebuilds them from the stored lines, Quadrant and
 * Radius on each call. Quadrant picks which of the four angles at the crossing is measured; any
 * value but 1 to 4, including the default 0, makes Update throw NotSupportedException.
 */
using System;
using System.Drawing;
using GLib;
using GLib.GDrawing;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics.Dimensions
{
    public class LorvaraGDimAngular : LorvaraGDimension
    {
        private bool m_AutoAngleCalc;
        private int m_Quadrant;
        private double m_Radius;
        private int m_RoundingDigits = 2;
        /// <summary>
        /// End points of the first line (m_V11, m_V12) and the second line (m_V21, m_V22), stored
        /// by SetLine exactly as passed.
        /// </summary>
        private Vector3 m_V11;
        private Vector3 m_V12;
        private Vector3 m_V21;
        private Vector3 m_V22;

        public double Radius
        {
            get
            {
                return m_Radius;
            }
            set
            {                
                m_Radius = value;
            }
        }

        public int Quadrant
        {
            get
            {
                return m_Quadrant;
            }
            set
            {
                m_Quadrant = value;
            }
        }        

        public void SetLine(Vector3 v11, Vector3 v12, Vector3 v21, Vector3 v22, GCoordinateSystem cood)
        {
            m_V11 = v11;
            m_V12 = v12;
            m_V21 = v21;
            m_V22 = v22;            
        }

        public void AutoAngleCalc(bool auto, int roundingDigits)
        {
            m_AutoAngleCalc = auto;
            m_RoundingDigits = roundingDigits;
        }

        public virtual void Update(bool autoText)
        {            
            RemoveAllChildren();            
            Vector3 intPoint = GetIntersectionLineLine(m_V11, m_V12, m_V21, m_V22);
            double line1Angle = Vector3.Angle(m_V12 - m_V11);
            double line2Angle = Vector3.Angle(m_V22 - m_V21);

            // Ordering the two direction angles makes the quadrant cases below independent of
            // which line was passed first.
            if (line1Angle > line2Angle)
            {
                double tmp = line1Angle;
                line1Angle = line2Angle;
                line2Angle = tmp;
            }
            Vector3 Arc1, Arc12;
            // Each quadrant picks two of the four rays the crossing lines form, adding π to
            // reverse a line; quadrant 3, for example, measures between both reversed rays.
            if (m_Quadrant == 1)
            {
                Arc1 = intPoint + Vector3.SetPolar(m_Radius, line1Angle);
                Arc12 = intPoint + Vector3.SetPolar(m_Radius, line2Angle);
            }
            else if (m_Quadrant == 2)
            {
                Arc1 = intPoint + Vector3.SetPolar(m_Radius, line2Angle);
                Arc12 = intPoint + Vector3.SetPolar(m_Radius, line1Angle + Math.PI);
            }
            else if (m_Quadrant == 3)
            {
                Arc1 = intPoint + Vector3.SetPolar(m_Radius, line1Angle + Math.PI);
                Arc12 = intPoint + Vector3.SetPolar(m_Radius, line2Angle + Math.PI);                                
            }
            else if (m_Quadrant==4)
            {
                Arc1 = intPoint + Vector3.SetPolar(m_Radius, line2Angle + Math.PI);
                Arc12 = intPoint + Vector3.SetPolar(m_Radius, line1Angle);
            }
            else
            {
                throw new NotSupportedException();
            }
            double width = 2 * m_Radius;
            double height = width;
            Vector3 topLeft = intPoint - new Vector3(m_Radius, m_Radius);
            double startAngle = Vector3.Angle(Arc1 - intPoint);
            double	endAngle = Vector3.Angle(Arc12 - intPoint);
            double sweepAngle = Math.Abs(Vector3.Angle(Arc1 - intPoint, Arc12 - intPoint));
            // When the second end lies clockwise from the first, the ends are exchanged so the
            // arc runs counter-clockwise from startAngle.
            double ccwAngle = endAngle - startAngle;
            // Example: startAngle 350° and endAngle 10° give −340°, which becomes 20°, so there is
            // no swap; startAngle 10° and endAngle 350° give 340°, more than half a turn, so the
            // ends swap.
            if (ccwAngle < 0)
            {
                ccwAngle += 2 * Math.PI;
            }
            if (ccwAngle > Math.PI)
            {
                Vector3 tmpArc = Arc1;
                Arc1 = Arc12;
                Arc12 = tmpArc;
                double tmpAngle = startAngle;
                startAngle = endAngle;
                endAngle = tmpAngle;
            }
            GArc arc = new GArc(topLeft.X, topLeft.Y, width, height,
                startAngle * (180 / Math.PI), sweepAngle * (180 / Math.PI), false);
            AddChild(arc);
            double ArrowAngle;
            // ArrowAngle is the angle whose arc length equals the arrow size (length divided by
            // radius); a radius at or below 0.000001 gives 0.
            if (m_Radius > 0.000001)
            {
                ArrowAngle = m_ArrowSize / m_Radius;
            }
            else
            {
                ArrowAngle = 0;
            }
            Vector3 ArrowP1 = Vector3.SetPolar(m_Radius, startAngle + ArrowAngle);
            ArrowP1 = ArrowP1 + intPoint;
            double angleArrowP1 = Arc1.AngleTo(ArrowP1);
            Vector3 ArrowP2 = Vector3.SetPolar(m_Radius, endAngle - ArrowAngle);
            ArrowP2 = ArrowP2 + intPoint;
            double angleArrowP2 = Arc12.AngleTo(ArrowP2);

            // Arc length is radius times sweep in radians. With radius 50, a quarter-turn sweep
            // and the default arrow size 10, it is about 78.5, not below 20, so both arrow angles
            // turn by half a turn; a shorter arc leaves them unturned, which flips the arrows to
            // the outside.
            double arrowCoordinatesLength = m_Radius * sweepAngle;
            bool placeArrowsOutside = arrowCoordinatesLength < m_ArrowSize * 2;
            if (!placeArrowsOutside)
            {
                angleArrowP1 = angleArrowP1 - Math.PI;
                angleArrowP2 = angleArrowP2 - Math.PI;
            }
            ShapeArrow(Arc1, (float)angleArrowP1, (float)ArrowSize);
            ShapeArrow(Arc12, (float)angleArrowP2, (float)ArrowSize);
            AddChild(m_Text);
            Vector3 middlePoint = GetMiddlepoint(startAngle, sweepAngle, m_Radius, intPoint);
            // The text follows the tangent at the arc's middle. When that tangent falls in roughly
            // the left half-turn, the text turns by π to stay upright, and the shift goes to the
            // matching side, keeping DimensionLineGap plus half the text height off the arc.
            double textAngle = middlePoint.AngleTo(intPoint) - Math.PI / 2;
            double textHeight = GetTextHeight(m_Text);
            Vector3 shiftVector;
            if ((textAngle > Math.PI * 3 / 2 - 0.001) ||
                (textAngle < Math.PI / 2 - 0.001))
            {
                shiftVector = Vector3.SetPolar(DimensionLineGap + textHeight / 2, textAngle + Math.PI / 2);
                textAngle = textAngle;
            }
            else
            {
                shiftVector = Vector3.SetPolar(DimensionLineGap + textHeight / 2, textAngle - Math.PI / 2);
                textAngle = textAngle + Math.PI;
            }
            middlePoint = middlePoint - shiftVector;
            if (m_AutoAngleCalc)
            {
                // Example: a sweep of π/3 with 2 rounding digits yields the text 60°.
                m_Text.Text = Math.Round(sweepAngle * (180 / Math.PI), m_RoundingDigits) + "°";                
            }                
            m_Text.OffsetTo(middlePoint.X, middlePoint.Y, GCoordinateSystem.GWorld);
            m_Text.RotateInPlaceBy(textAngle * ( 180 / Math.PI));
        }
        private static Vector3 GetIntersectionLineLine(Vector3 v11,Vector3 v12, Vector3 v21,Vector3 v22)
        {
            // Va and Vb give the parameter along the first line where it meets the second. For
            // lines (0,0)-(2,2) and (0,2)-(2,0), Va is −4 and Vb is −8, so the parameter is 0.5
            // and the point is (1,1).
            Vector3 result;
            double Va = (v22.X - v21.X) * (v11.Y - v21.Y) - (v22.Y - v21.Y) * (v11.X - v21.X);
            double Vb = (v22.Y - v21.Y) * (v12.X - v11.X) - (v22.X - v21.X) * (v12.Y - v11.Y);

            // Parallel or nearly parallel lines, with |Vb| at or below 1e-10, produce an invalid
            // Vector3, the same marker the base class tests through Valid.
            if (Math.Abs(Vb) > 0.0000000001)
            {
                double Vab = Va / Vb;

                double x = v11.X + Vab * (v12.X - v11.X);
                double y = v11.Y + Vab * (v12.Y - v11.Y);

                result = new Vector3(x, y);
            }
            else
            {
                result = new Vector3(false);
            }
            return result;
        }

        private static Vector3 GetMiddlepoint(double startAngle, double sweepAngle, double radius, Vector3 p)
        {
            double middlePointAngle = startAngle + sweepAngle / 2;
            Vector3 middlePoint = Vector3.SetPolar(radius, middlePointAngle);
            middlePoint = middlePoint + p;
            return middlePoint;
        }

    }
}
