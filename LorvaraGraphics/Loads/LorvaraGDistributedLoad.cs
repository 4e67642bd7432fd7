/*
 * Draws a distributed load along a chain of points. Update discards every earlier child and
 * rebuilds them from the paired Values and Locations arrays: one arrow and one tail line per
 * value, plus a line joining each point to the next.
 */
using GLib;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics.Loads
{
  public class LorvaraGDistributedLoad : LorvaraGLoad
  {
    private double[] m_Values;
    private Vector3[] m_Locations;
    public double[] Values
    {
        get
        {
          return this.m_Values;
        }
        set
        {
          this.m_Values = value;
        }
    }
    public Vector3[] Locations
    {
        get
        {
          return this.m_Locations;
        }
        set
        {
          this.m_Locations = value;
        }
    }

    /// <summary>
    /// Needs at least two values and at least as many locations as values. The last point has no
    /// next point, so its arrow angle is taken from the segment before it. Each arrow points at the
    /// angle AngleTo gives from point i to the next, plus π/2. Its tail is offset from the point by
    /// SetPolar of the value at that angle plus π, so the tail's length scales with the value.
    /// </summary>
    public void Update()
    {
        RemoveAllChildren();
        for (int index = 0; index < this.m_Values.Length; ++index)
        {
          GArrow eArrow = new GArrow();
          this.AddChild(eArrow);
          GLine eLine = new GLine();
          if (index < this.m_Values.Length - 1)
          {
            eLine.SetStartPoint(this.m_Locations[index], GCoordinateSystem.Folder);
            eLine.SetEndPoint(this.m_Locations[index+1], GCoordinateSystem.Folder);
            this.AddChild(eLine);
          }
          double XAngle;
          if (index == this.m_Values.Length - 1)
            XAngle = (this.m_Locations[index - 1].AngleTo(this.m_Locations[index]) + System.Math.PI / 2);
          else
            XAngle = (this.m_Locations[index].AngleTo(this.m_Locations[index + 1]) + System.Math.PI / 2);
          eArrow.SetData(this.m_Locations[index], XAngle, this.m_ArrowSize);
          eLine = new GLine();
          this.AddChild(eLine);
          Vector3 xVec3 = this.m_Locations[index] + Vector3.SetPolar(this.m_Values[index], System.Math.PI + XAngle);
          eLine.SetStartPoint(xVec3, GCoordinateSystem.Folder);
          eLine.SetEndPoint(this.m_Locations[index], GCoordinateSystem.Folder);
        }
    }
  }
}
