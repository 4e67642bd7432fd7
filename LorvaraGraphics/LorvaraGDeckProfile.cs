using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using GLib;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics
{
    /// <summary>
    /// The deck outline of a slab section, taken from a path in local coordinates. Each figure of
    /// the path is drawn as its own chain of segments.
    /// </summary>
    public class LorvaraGDeckProfile : GPolyline
    {
        private readonly List<Vector3[]> m_Segments = new List<Vector3[]>();

        /// <summary>
        /// The outline segments in local coordinates, arcs flattened.
        /// </summary>
        internal List<Vector3[]> Segments
        {
            get { return m_Segments; }
        }

        public void SetPath(GraphicsPath path)
        {
            ClearAllPoints();
            m_Segments.Clear();
            using (GraphicsPath flat = (GraphicsPath)path.Clone())
            {
                flat.Flatten();
                if (flat.PointCount == 0)
                    return;
                PointF[] pts = flat.PathPoints;
                byte[] types = flat.PathTypes;
                for (int i = 1; i < pts.Length; i++)
                {
                    // A start marker begins a new figure, so no segment joins it to the point before.
                    if ((types[i] & (byte)PathPointType.PathTypeMask) == (byte)PathPointType.Start)
                        continue;
                    m_Segments.Add(new[] { new Vector3(pts[i - 1].X, pts[i - 1].Y), new Vector3(pts[i].X, pts[i].Y) });
                    AddLine(pts[i - 1].X, pts[i - 1].Y, pts[i].X, pts[i].Y, GCoordinateSystem.GLocal);
                }
            }
        }
    }
}
