using GLib;
using GLib.GDrawing.GElement;
using System;

namespace Lorvara.Graphics.Dimensions
{
  /// <summary>
  /// A polyline with an arrow head at its first point, pointing back along the first segment.
  /// </summary>
  public class LorvaraGDimLeader : GPolyline
  {
    readonly GArrow arrow = new GArrow();
    protected double m_ArrowSize = 10.0;
    public LorvaraGDimLeader()
    {
      AddChild(arrow);
    }


    public double ArrowSize
    {
      get
      {
        return this.m_ArrowSize;
      }
      set
      {
        m_ArrowSize = value;
        ReDraw();
      }
    }

    protected override void ReDraw()
    {
      base.ReDraw();
      Vector3[] points = GetPoints(GCoordinateSystem.View);
      // The arrow is placed only when there are at least two points. A leader with fewer points shows no
      // arrow.
      if (points.Length >= 2)
      {
        Vector3 p1 = points[0];
        Vector3 p2 = points[1];
        double ang = Vector3.Angle(p2 - p1);
        // Adding pi turns the direction from p2 to p1 around, so the head points at p1.
        arrow.SetData(p1, ang + Math.PI, m_ArrowSize);
      }
    }
  }
}
