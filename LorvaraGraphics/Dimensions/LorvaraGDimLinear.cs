/*
 * Linear dimension whose angle and two extension points live in the shared m_edata object, stored
 * in GCADOrigin coordinates; the setters convert incoming points into that system and the getters
 * convert them back. Update rebuilds every child: it projects both extension points onto a line
 * through DefinitionPoint in the direction Angle, draws the dimension line between the
 * projections, then draws one extension line from each measured point to its projection.
 * LorvaraGDimAligned reads and rewrites the same m_edata and DefinitionPoint in its own Update.
 */
using System;
using System.Drawing;
using GLib;
using GLib.GDrawing;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics.Dimensions
{
    /// <summary>
    /// Linear dimension measured along the direction Angle through the definition point. Both
    /// extension points are projected onto that base line.
    /// </summary>
    public class LorvaraGDimLinear : LorvaraGDimension
    {

        /// <summary>
        /// A plain holder behind a readonly reference: the reference never changes, but derived
        /// classes read and set its properties directly.
        /// </summary>
        protected class LorvaraGDimLinearData
        {
            private double angle;
            private Vector3 extensionPoint1;
            private Vector3 extensionPoint2;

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

            public Vector3 ExtensionPoint1
            {
                get
                {
                    return extensionPoint1;
                }
                set
                {
                    extensionPoint1 = value;
                }
            }

            public Vector3 ExtensionPoint2
            {
                get
                {
                    return extensionPoint2;
                }
                set
                {
                    extensionPoint2 = value;
                }
            }
        }

        protected readonly LorvaraGDimLinearData m_edata = new LorvaraGDimLinearData();

        public double Angle
        {
            get
            {
                return m_edata.Angle;
            }
            set
            {
                m_edata.Angle = value;
            }
        }

        /// <summary>
        /// The result is the segment's projection onto the measuring direction: distance times the
        /// cosine of the segment's direction relative to Angle. For points (0,0) and (3,4) with
        /// Angle 0, the distance 5 times cos(atan2(4,3)) = 0.6 gives 3. Abs keeps it positive when
        /// the segment points against Angle.
        /// </summary>
        public double Length
        {
            get
            {
                return Math.Abs(m_edata.ExtensionPoint1.Distance(m_edata.ExtensionPoint2) *
                                Math.Cos(m_edata.ExtensionPoint1.AngleTo(m_edata.ExtensionPoint2) - m_edata.Angle));
            }
        }

        /// <summary>
        /// Points are always stored in GCADOrigin, whatever system the caller passes.
        /// </summary>
        public void SetExtensionPoint1(Vector3 point, GCoordinateSystem cood)
        {
            m_edata.ExtensionPoint1 = ConvertToOrigin(point, cood);
        }

        public Vector3 GetExtensionPoint1(GCoordinateSystem cood)
        {            
            return ConvertSysToSys(m_edata.ExtensionPoint1, 
                                    GCoordinateSystem.GCADOrigin, cood);            
        }

        public void SetExtensionPoint2(Vector3 point, GCoordinateSystem cood)
        {
            m_edata.ExtensionPoint2 = ConvertToOrigin(point, cood);
        }

        public Vector3 GetExtensionPoint2(GCoordinateSystem cood)
        {            
            return ConvertSysToSys(m_edata.ExtensionPoint2, 
                                   GCoordinateSystem.GCADOrigin, cood);
        }

        /// <summary>
        /// Clearing all children first means repeated calls never stack geometry.
        /// </summary>
        public virtual void Update(bool autoText)
        {

            RemoveAllChildren();

            double ExtensionLineOffset = this.ExtensionLineOffset;
            double ExtensionLineExtension = this.ExtensionLineExtension;

            double BaseLineAngle = m_edata.Angle + Math.PI / 2;
            // Only the direction matters. The length 100 gives the base line used for the
            // nearest-point projection, and BaseLineVOffset1 is not used.
            Vector3 BaseLineVOffset = Vector3.SetPolar(100,m_edata.Angle);
            Vector3 BaseLineVOffset1 = Vector3.SetPolar(100, BaseLineAngle);

            // The helper line is never added as a child, so it is not drawn; it only serves the
            // two projections.
            GLine BaseLine = GLine.CreateLine();
            BaseLine.SetStartPoint(m_Data.DefinitionPoint, GCoordinateSystem.GCADOrigin);
            BaseLine.SetEndPoint(m_Data.DefinitionPoint + BaseLineVOffset, GCoordinateSystem.GCADOrigin);

            // For Angle 0 and definition point (0,10), extension point (4,0) projects to (4,10).
            Vector3 extPoint1 = BaseLine.GetNearestPointOnEntity(m_edata.ExtensionPoint1, 
                                                                 GCoordinateSystem.GCADOrigin);
            Vector3 extPoint2 = BaseLine.GetNearestPointOnEntity(m_edata.ExtensionPoint2, 
                                                                 GCoordinateSystem.GCADOrigin);

            // The dimension line is drawn before the extension lines, so it comes first among the
            // children.
            updateCreateDimensionLine(extPoint1, extPoint2, true, true, autoText);

            // The extension lines run from the measured point toward its projection. The line
            // starts ExtensionLineOffset away from the point and ends ExtensionLineExtension
            // beyond the dimension line.
            Vector3 V1 = Vector3.SetPolar(ExtensionLineExtension, m_edata.ExtensionPoint1.AngleTo(extPoint1));
            // V1 overshoots past the projection and V2 leaves a gap at the measured point. With
            // offset 2 and extension 3, point (4,0) and projection (4,10) give a line from (4,2)
            // to (4,13).
            Vector3 V2 = Vector3.SetPolar(ExtensionLineOffset, m_edata.ExtensionPoint1.AngleTo(extPoint1));
            Vector3 V1r = Vector3.SetPolar(ExtensionLineExtension, m_edata.ExtensionPoint2.AngleTo(extPoint2));
            Vector3 V2r = Vector3.SetPolar(ExtensionLineOffset, m_edata.ExtensionPoint2.AngleTo(extPoint2));

            // A point already on the base line gives no direction to the projection. A direction
            // perpendicular to the line from the definition point is used instead.
            if ((m_edata.ExtensionPoint1 - extPoint1).Magnitude < 0.000001)
            {
                // The fallback direction is the angle from the definition point to the projection,
                // turned back a quarter turn.
                V1 = Vector3.SetPolar(ExtensionLineExtension, m_Data.DefinitionPoint.AngleTo(extPoint1) - Math.PI / 2);
                V2 = Vector3.SetPolar(ExtensionLineOffset, m_Data.DefinitionPoint.AngleTo(extPoint1) - Math.PI / 2);
            }
            if ((m_edata.ExtensionPoint2 - extPoint2).Magnitude < 0.000001)
            {
                V1r = Vector3.SetPolar(ExtensionLineExtension, m_Data.DefinitionPoint.AngleTo(extPoint2) - Math.PI / 2);
                V2r = Vector3.SetPolar(ExtensionLineOffset, m_Data.DefinitionPoint.AngleTo(extPoint2) - Math.PI / 2);
            }
            // Each extension line is attached before its points are set, matching the order the
            // aligned dimension uses.
            GLine LineDim1 = GLine.CreateLine();
            AddChild(LineDim1);
            LineDim1.SetStartPoint(m_edata.ExtensionPoint1 + V2, GCoordinateSystem.GCADOrigin);
            LineDim1.SetEndPoint(extPoint1 + V1, GCoordinateSystem.GCADOrigin);

            // Reusing the variable does not remove the first line, because it is already a child.
            LineDim1 = GLine.CreateLine();
            AddChild(LineDim1);
            LineDim1.SetStartPoint(m_edata.ExtensionPoint2 + V2r, GCoordinateSystem.GCADOrigin);
            LineDim1.SetEndPoint(extPoint2 + V1r, GCoordinateSystem.GCADOrigin);

            Pen = Pen;
        }
    }
}
