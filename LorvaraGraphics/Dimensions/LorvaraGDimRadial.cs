/*
 * Draws a radial dimension as a single line from the base class's definition point toward a second
 * point, with one arrow at that second point and the text along the line. SetEndPoint stores the
 * second point, converted to the GCADOrigin system, in a private nested data object, and
 * GetEndPoint converts it back. Update rebuilds the arrow, line and text from the two points and
 * the shared arrow, gap and font settings.
 */
using System;
using System.Drawing;
using GLib;
using GLib.GDrawing;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics.Dimensions
{
    public class LorvaraGDimRadial : LorvaraGDimension
    {

        private class LorvaraGDimRadialData
        {
            private Vector3 definitionPoint;

            public Vector3 DefinitionPoint
            {
                get
                {
                    return definitionPoint;
                }
                set
                {
                    definitionPoint = value;
                }
            }
        }

        private readonly LorvaraGDimRadialData m_edata = new LorvaraGDimRadialData();

        public void SetEndPoint(Vector3 point, GCoordinateSystem cood)
        {
            m_edata.DefinitionPoint = ConvertToOrigin(point, cood);
        }

        public Vector3 GetEndPoint(GCoordinateSystem cood)
        {
            return ConvertSysToSys(m_edata.DefinitionPoint,
                                   GCoordinateSystem.GCADOrigin, cood);
        }

        public void Update(bool autoText)
        {

            Reset();

            Vector3 X1 = m_Data.DefinitionPoint;
            Vector3 X2 = m_edata.DefinitionPoint;
            double angle = X1.AngleTo(X2);
            double TextHeight = GetTextHeight();
            double DimensionLineGap = m_DimensionLineGap;
            double length = X1.Distance(X2);
            // When the line is too short for two arrow sizes plus the text width, it is lengthened
            // by that amount past the end point and the arrow is reversed. For example, length 30,
            // arrow size 10 and text width 25 give a length of 75, with the text centre at 52.5,
            // beyond the end point.
            bool inVerse = (length < m_ArrowSize * 2 + GetTextWidth());
            double arrowAngle = angle;
            if (inVerse)
            {
                length = length + m_ArrowSize * 2 + GetTextWidth();
                arrowAngle = angle + Math.PI;
            }
            GPolyline arrow = ShapeArrow(X2, (float)arrowAngle, (float)m_ArrowSize);
            AddChild(arrow);

            Vector3 VMove;
            Vector3 V;
            V = Vector3.SetPolar(length, angle);
            V = V + X1;
            GLine Line = GLine.CreateLine();
            Line.SetStartPoint(X1, GCoordinateSystem.GParent);
            Line.SetEndPoint(V, GCoordinateSystem.GParent);
            AddChild(Line);


            double TextAngle;

            // Directions in roughly the left half-turn flip the text by π so it reads upright,
            // with VMove on the matching side so the text keeps DimensionLineGap plus half its
            // height off the line.
            if ((angle > Math.PI * 3 / 2 + 0.001) ||
                (angle < Math.PI / 2 + 0.001))
            {
                VMove = Vector3.SetPolar(DimensionLineGap + TextHeight / 2, angle + Math.PI / 2);
                TextAngle = angle;
            }
            else
            {
                VMove = Vector3.SetPolar(DimensionLineGap + TextHeight / 2, angle - Math.PI / 2);
                TextAngle = angle + Math.PI;
            }
            Vector3 PosText;

            // A stored text position is used only while it is valid and autoText is false;
            // otherwise the text is placed along the line as computed below.
            if (m_Data.MiddleOfText.Valid  && autoText==false)
            {
                PosText = m_Data.MiddleOfText;
            }
            else
            {
                if (inVerse)
                {
                    PosText = Vector3.SetPolar(length - m_Text.Width / 2 - m_ArrowSize, angle);
                }
                else
                {
                    PosText = Vector3.SetPolar(length / 2, angle);
                }
                PosText = PosText + X1;
                PosText = PosText - VMove;
            }
            m_Text.OffsetBy((float)PosText.X, (float)PosText.Y, GCoordinateSystem.GParent);
            m_Text.RotateInPlaceBy((float)(TextAngle * (180 / Math.PI)));            
            AddChild(m_Text);
        }
    }
}
