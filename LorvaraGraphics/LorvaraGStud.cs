using GLib;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics
{
    /// <summary>
    /// A shear stud standing up from its foot at the local origin: a shank Diameter wide and
    /// TotalDepth tall overall, topped by a head HeadDiameter wide and HeadThk thick.
    /// </summary>
    public class LorvaraGStud : GPolyline
    {
        public double TotalDepth { get; set; }
        public double Diameter { get; set; }
        public double HeadDiameter { get; set; }
        public double HeadThk { get; set; }

        /// <summary>
        /// Rebuilds the outline from the sizes. y points down, so the stud runs to negative y.
        /// </summary>
        internal void UpdateGeometry()
        {
            ClearAllPoints();
            double d = Diameter / 2, h = HeadDiameter / 2, neck = -(TotalDepth - HeadThk), top = -TotalDepth;
            AddPoints(new[]
            {
                new Vector3(-d, 0), new Vector3(-d, neck), new Vector3(-h, neck), new Vector3(-h, top),
                new Vector3(h, top), new Vector3(h, neck), new Vector3(d, neck), new Vector3(d, 0)
            });
            Closed = true;
        }
    }
}
