/*
 * Abstract base holding what the dimension types share: one GText, the arrow size, the extension
 * line offset and extension, the gap between line and text, and a data object with the definition
 * point, an optional text position, alignment and an extra text angle. The Set methods store
 * points converted to the GCADOrigin system, and the Get methods convert them back.
 * updateCreateDimensionLine builds a straight dimension line with arrows through ShapeArrow and
 * places and rotates the text.
 */
using System;
using System.Drawing;
using GLib;
using GLib.GDrawing;
using GLib.GDrawing.GElement;
using Lorvara.Graphics.Dimensions;

namespace Lorvara.Graphics.Dimensions
{
    public abstract class LorvaraGDimension : LorvaraCompositeElement
    {

        /// <summary>
        /// Angle is an extra text rotation in degrees, applied on top of the line direction;
        /// MiddleOfText starts invalid.
        /// </summary>
        protected class LorvaraGDimensionData
        {
            private double angle;
            private Vector3 definitionPoint;
            private HAlign halign;
            private Vector3 middleOfText;
            private VAlign valign;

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

            public Vector3 MiddleOfText
            {
                get
                {
                    return middleOfText;
                }
                set
                {
                    middleOfText = value;
                }
            }

            public VAlign Valign
            {
                get
                {
                    return valign;
                }
                set
                {
                    valign = value;
                }
            }

            public HAlign Halign
            {
                get
                {
                    return halign;
                }
                set
                {
                    halign = value;
                }
            }

            public double Angle
            {
                get
                {
                    return angle;
                }
                set
                {
                    angle = value;
                }
            }
        }

        public enum VAlign
        {
            VAlignTop,
            VAlignMiddle,
            VAlignBottom
        }

        public enum HAlign
        {
            HAlignLeft,
            HAlignCenter,
            HAlignRight
        }

        protected double m_ArrowSize = 10;
        protected double m_DimensionLineGap;
        protected double m_ExtensionLineExtension = 10;

        protected double m_ExtensionLineOffset = 10;
        protected LorvaraGDimensionData m_Data = new LorvaraGDimensionData();

        protected GText m_Text;

        protected LorvaraGDimension()
        {
            m_Text = GText.CreateText();
            m_Text.Text = "Empty";
            // An invalid MiddleOfText makes the builders choose the text position themselves until
            // SetMiddleOfText stores one.
            m_Data.MiddleOfText = new Vector3(false);
        }

        public void SetFontSize(float fontSize)
        {
            // Only the size changes; the family of the current font is kept.
            m_Text.Font = new Font(m_Text.Font.FontFamily, fontSize);
        }

        public Font TextFont
        {
            get
            {
                return m_Text.Font;
            }
            set
            {
                m_Text.Font = value;
            }
        }

        public string DimText
        {
            get { return m_Text.Text; }
            set { m_Text.Text = value; }
        }

        public double TextAngle
        {
            get { return m_Data.Angle; }
            set
            {
                m_Data.Angle = value;
            }
        }

        public Brush TextBrush
        {
            get { return m_Text.TextBrush; }
            set { m_Text.TextBrush = value; }
        }

        public Brush TextBackgroundBrush
        {
            get { return m_Text.Brush; }
            set
            {
                m_Text.Brush= value;
            }
        }

        public double ExtensionLineOffset
        {
            get
            {
                return m_ExtensionLineOffset;
            }
            set
            {
                m_ExtensionLineOffset = value;
            }
        }

        public double ExtensionLineExtension
        {
            get
            {
                return m_ExtensionLineExtension;
            }
            set
            {
                m_ExtensionLineExtension = value;
            }
        }

        public double ArrowSize
        {
            get
            {
                return m_ArrowSize;
            }
            set
            {
                m_ArrowSize = value;
            }
        }

        public double DimensionLineGap
        {
            get
            {
                return m_DimensionLineGap;
            }
            set
            {
                m_DimensionLineGap = value;
            }
        }

        public void SetDefinitionPoint(Vector3 point, GCoordinateSystem cood)
        {
            m_Data.DefinitionPoint = ConvertToOrigin(point, cood);            
        }

        public Vector3 GetDefinitionPoint(GCoordinateSystem cood)
        {            
            return ConvertSysToSys(m_Data.DefinitionPoint,
                                   GCoordinateSystem.GCADOrigin, cood);
        }

        /// <summary>
        /// Stored in GCADOrigin coordinates; while valid, it replaces alignment-based placement in
        /// updateCreateDimensionLine when forceAutoText is false.
        /// </summary>
        public void SetMiddleOfText(Vector3 point, GCoordinateSystem cood)
        {
            m_Data.MiddleOfText = ConvertToOrigin(point, cood);
        }

        public Vector3 GetMiddleOfText(GCoordinateSystem cood)
        {
            return ConvertSysToSys(m_Data.MiddleOfText,
                                   GCoordinateSystem.GCADOrigin, cood);            
        }

        public void SetAlignment(VAlign v, HAlign h)
        {
            m_Data.Valign = v;
            m_Data.Halign = h;
        }


        public double GetTextHeight()
        {
            return GetTextHeight(m_Text);
        }

        public double GetTextWidth()
        {
            return GetTextWidth(m_Text);
        }

        /// <summary>
        /// Adds a line from p1 to p2 with optional arrows at each end and places the text;
        /// forceAutoText set to true ignores any stored position and alignment and centres the text
        /// beside the line. Distances and angles use p1 and p2 with Z dropped, while the line
        /// itself keeps the given points.
        /// </summary>
        protected void updateCreateDimensionLine(Vector3 p1, Vector3 p2, bool arrow1, bool arrow2, bool forceAutoText)
        {
            double DimensionLineGap = m_DimensionLineGap;
            Vector3 pp1 = new Vector3(p1.X, p1.Y, 0);
            Vector3 pp2 = new Vector3(p2.X, p2.Y, 0);
            double dist = Vector3.Distance(pp1, pp2);
            // Lines shorter than 2.5 arrow sizes (25 with the default size 10) count as short: the
            // line is lengthened by two arrow sizes past each end, and the arrow angles are
            // swapped so the arrows sit outside.
            bool verbose = dist < m_ArrowSize * 2.5;
            GLine line = GLine.CreateLine();
            AddChild(line);
            line.SetStartPoint(p1, GCoordinateSystem.GWorld);
            line.SetEndPoint(p2, GCoordinateSystem.GWorld);
            float p1RotAngle, p2RotAngle;

            if (verbose)
            {
                p1RotAngle = (float)pp1.AngleTo(pp2);
                p2RotAngle = (float)pp2.AngleTo(pp1);
                Vector3 _newDx = Vector3.SetPolar(m_ArrowSize * 2, p2RotAngle);
                line.SetStartPoint(p1 + _newDx, GCoordinateSystem.GWorld);
                line.SetEndPoint(p2 - _newDx, GCoordinateSystem.GWorld);
            }
            else
            {
                p1RotAngle = (float)pp2.AngleTo(pp1);
                p2RotAngle = (float)pp1.AngleTo(pp2);
            }
            if (arrow1)
                ShapeArrow(p1, p1RotAngle, (float)ArrowSize);
            if (arrow2)
                ShapeArrow(p2, p2RotAngle, (float)ArrowSize);
            AddChild(m_Text);
            m_Text.SetOrigin(0, 0, GCoordinateSystem.GWorld);
            double dimAngle = (float)pp1.AngleTo(pp2);
            bool textAdapted = false;
            // textAngle is the line direction, turned by π when that direction would print the
            // text upside down; textAdapted records whether that turn was made.
            double textAngle = MakeAngleReadable(dimAngle, true, ref textAdapted);
            // A temporary copy carrying the extra rotation TextAngle is added only long enough to
            // measure the rotated text height, then removed.
            GText temp = new GText();
            AddChild(temp);
            temp.Text = m_Text.Text;
            temp.RotateBy((float)m_Data.Angle, 0d, 0d, GCoordinateSystem.GWorld);
            double textHeight = GetTextHeight(temp);
            RemoveChild(temp);
            Vector3 middlePointOfText;
            if (!forceAutoText)
            {
                middlePointOfText = m_Data.MiddleOfText;
                // Without a stored position, the text is placed by alignment: an axes object is
                // aligned with the line at its start, the position is built in that frame, and
                // then it is converted back.
                if (!middlePointOfText.Valid)
                {
                    VAlign vAlign = m_Data.Valign;
                    HAlign hAlign = m_Data.Halign;

                    GAxes axis = new GAxes();
                    line.AddChild(axis);
                    Vector3 Vec = line.GetEndPoint(GCoordinateSystem.GLocal) - line.GetStartPoint(GCoordinateSystem.GLocal);
                    double Angle = Vector3.Angle(Vec);
                    axis.RotateInPlaceBy(Angle * (180.0 / Math.PI));

                    Vector3 startPoint = line.GetStartPoint(GCoordinateSystem.GScreen);
                    axis.OffsetTo(startPoint.X, startPoint.Y, GCoordinateSystem.GScreen);
                    double distance = line.GetLength();
                    // Y runs across the line: 0 on it, or DimensionLineGap plus half the text
                    // height to either side. X runs along it: gap plus half the text width from
                    // the start, half the line length, or the same margin from the end.
                    if (vAlign == VAlign.VAlignMiddle)
                    {
                        middlePointOfText.Y = 0;
                    }
                    if (vAlign == VAlign.VAlignBottom)
                    {
                        middlePointOfText.Y = -1*(DimensionLineGap + textHeight/2);
                    }
                    if (vAlign == VAlign.VAlignTop)
                    {
                        middlePointOfText.Y = DimensionLineGap + textHeight/2;
                    }
                    if (hAlign == HAlign.HAlignLeft)
                    {
                        middlePointOfText.X = DimensionLineGap + GetTextWidth(temp) / 2;
                    }
                    if (hAlign == HAlign.HAlignCenter)
                    {
                        middlePointOfText.X = distance/2;
                    }
                    if (hAlign == HAlign.HAlignRight)
                    {
                        middlePointOfText.X = distance - (DimensionLineGap + GetTextWidth(temp) / 2);                        
                    }
                    middlePointOfText = Convert(middlePointOfText,
                                  axis, GCoordinateSystem.GLocal,
                                  GCoordinateSystem.GLocal);
                    line.RemoveChild(axis);
                }
            }
            else
            {
                middlePointOfText = GetMiddlepoint(pp1, pp2);
                Vector3 shiftVector;
                // The side follows textAdapted so the text lands on the same world side whichever
                // way the line runs; dimAngle 0 and π both shift toward the −π/2 direction.
                if (textAdapted)
                {
                    shiftVector = Vector3.SetPolar(DimensionLineGap + textHeight / 2, dimAngle - Math.PI / 2);
                }
                else
                {
                    shiftVector = Vector3.SetPolar(DimensionLineGap + textHeight / 2, dimAngle + Math.PI / 2);                    
                }
                middlePointOfText = middlePointOfText - shiftVector;
            }
            m_Text.SetOrigin((float)middlePointOfText.X, (float)middlePointOfText.Y, GCoordinateSystem.GWorld);
            // Text wider than the line is pushed along textAngle past one end. With dist 20, width
            // 40 and gap 2, the centre moves 32 from the middle, leaving its near edge 2 beyond
            // the line end.
            if (GetTextWidth() > dist)
            {
                Vector3 shiftVector = Vector3.SetPolar((GetTextWidth() / 2 + dist / 2 + DimensionLineGap), textAngle);
                m_Text.OffsetBy((float)shiftVector.X, (float)shiftVector.Y, GCoordinateSystem.GWorld);
            }
            // TextAngle, in degrees, is added to the text direction converted from radians.
            double textRotationAngle = m_Data.Angle + textAngle * (180.0 / Math.PI);
            m_Text.RotateInPlaceBy((float)textRotationAngle);            
        }

        protected static double GetTextHeight(GText text)
        {
            return text.Height;
        }

        protected static double GetTextWidth(GText text)
        {
            return text.Width;
        }

        /// <summary>
        /// Each call adds a new GArrow as a child before SetData positions it; the arrow is
        /// returned typed as GPolyline.
        /// </summary>
        protected GPolyline ShapeArrow(Vector3 point, float angle, float arrowSize)
        {
            GArrow arrow = new GArrow();
            AddChild(arrow);
            arrow.SetData(point, angle, arrowSize);
            return arrow;
        }
        private static bool IsAngleReadable(double angle)
        {
            // True for directions outside roughly the left half-turn, from π/2 to 3π/2 each
            // lowered by 0.001; for example, 0 is readable and π is not.
            if ((angle > (Math.PI * 3 / 2 - 0.001)) || (angle < (Math.PI / 2 - 0.001)))
                return true;
            return false;
        }

        private static double MakeAngleReadable(double angle, bool readable, ref bool corrected)
        {
            double textAngle;
            bool readableText;
            // XOR with readable set to true makes readableText true exactly when the angle is not
            // readable, so it signals a turn by π rather than readability; π becomes 2π and
            // corrected is set.
            readableText = IsAngleReadable(angle) ^ readable;
            if (!readableText)
                textAngle = angle;
            else
            {
                textAngle = angle + Math.PI;
            }
            corrected = readableText;
            return textAngle;
        }

        private static Vector3 GetMiddlepoint(Vector3 v1, Vector3 v2)
        {
            return (v1 + v2)/2;
        }


    }
}
