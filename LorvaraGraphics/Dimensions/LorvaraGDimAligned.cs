/*
 * Rebuilds the drawing of an aligned linear dimension, measured parallel to the segment between
 * its two extension points. Update first snaps the stored definition point onto a line at a right
 * angle to that segment through the second extension point. It then draws one extension line from
 * each extension point and passes the offset segment to the base class's
 * updateCreateDimensionLine, which adds the dimension line, arrows and text.
 */
using System;
using System.Drawing;
using GLib;
using GLib.GDrawing;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics.Dimensions
{
    public class LorvaraGDimAligned : LorvaraGDimLinear
    {

        public override void Update(bool autoText)
        {

            RemoveAllChildren();

            // The helper line runs perpendicular to the measured segment, on both sides of it,
            // and is long enough to contain the projection of the definition point.
            Vector3 DimPosition = Vector3.SetPolar(100 + m_edata.ExtensionPoint2.Distance(m_Data.DefinitionPoint),
                               m_edata.ExtensionPoint1.AngleTo(m_edata.ExtensionPoint2) + Math.PI / 2);


            GLine InvLine = GLine.CreateLine();
            AddChild(InvLine);
            InvLine.SetStartPoint(m_edata.ExtensionPoint2 + DimPosition * -1, GCoordinateSystem.GWorld);
            InvLine.SetEndPoint(m_edata.ExtensionPoint2 + DimPosition, GCoordinateSystem.GWorld);

            // Projecting overwrites m_Data.DefinitionPoint, so the snapped point persists and
            // later updates start from it.
            m_Data.DefinitionPoint = InvLine.GetNearestPointOnEntity(m_Data.DefinitionPoint,
                                        GCoordinateSystem.GWorld);

            RemoveChild(InvLine);

            double ExtensionLineOffset = this.ExtensionLineOffset;
            double ExtensionLineExtension = this.ExtensionLineExtension;
            double Angle = m_edata.ExtensionPoint2.AngleTo(m_Data.DefinitionPoint);
            double length = m_edata.ExtensionPoint2.Distance(m_Data.DefinitionPoint);

            // The offset, extension and unit vectors all point from the measured segment toward
            // the snapped point; each extension line starts ExtensionLineOffset from its point and
            // ends ExtensionLineExtension beyond the dimension line.
            Vector3 VE1 = Vector3.SetPolar(ExtensionLineOffset, Angle);
            Vector3 VE2 = Vector3.SetPolar(ExtensionLineExtension, Angle);
            Vector3 VLengt = Vector3.SetPolar(1, Angle);

            GLine TempLine = GLine.CreateLine();
            AddChild(TempLine);
            TempLine.SetStartPoint(m_edata.ExtensionPoint1 + VE1, GCoordinateSystem.GWorld);
            TempLine.SetEndPoint(m_edata.ExtensionPoint1 + VLengt * length + VE2, GCoordinateSystem.GWorld);
            TempLine = GLine.CreateLine();
            AddChild(TempLine);
            TempLine.SetStartPoint(m_edata.ExtensionPoint2 + VE1, GCoordinateSystem.GWorld);
            TempLine.SetEndPoint(m_edata.ExtensionPoint2 + VLengt * length + VE2, GCoordinateSystem.GWorld);

            updateCreateDimensionLine(m_edata.ExtensionPoint1 + VLengt * length, m_edata.ExtensionPoint2 + VLengt * length, true, true, autoText);


        }
    }
}
