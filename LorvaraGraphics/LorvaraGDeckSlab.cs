using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using GLib;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics
{
    /// <summary>
    /// A composite slab section on a steel deck. In its local frame y = 0 is the slab top and y =
    /// TotalDepth the slab bottom, where the deck troughs lie. UpdateGeometry rebuilds every part
    /// from the properties: the concrete, the top line, the deck, the mesh, the bars and the studs.
    /// </summary>
    public class LorvaraGDeckSlab : GCompositeElement
    {
        /// <summary>
        /// Mesh bars from MeshOffset below the top: the cross bars as dots of BarDiameter every
        /// BarSpacing, on a line MeshLength long. DoubleMesh adds a second layer below the first.
        /// </summary>
        public class GMesh : GCompositeElement
        {
            public double MeshLength { get; set; }
            public bool DoubleMesh { get; set; }
            public double BarSpacing { get; set; }
            public double BarDiameter { get; set; }

            internal void UpdateGeometry(double offset)
            {
                RemoveAllChildren();
                int layers = DoubleMesh ? 2 : 1;
                for (int layer = 0; layer < layers; layer++)
                {
                    double top = offset + layer * 2 * BarDiameter;
                    double y = top + BarDiameter;
                    GLine line = GLine.CreateLine();
                    AddChild(line);
                    line.SetStartPoint(0, y, GCoordinateSystem.View);
                    line.SetEndPoint(MeshLength, y, GCoordinateSystem.View);
                    if (BarSpacing <= 0)
                        continue;
                    for (double x = BarSpacing / 2; x <= MeshLength; x += BarSpacing)
                    {
                        var dot = new GCircle();
                        AddChild(dot);
                        dot.Diameter = BarDiameter;
                        dot.SetCenter(x, top + BarDiameter / 2, GCoordinateSystem.View);
                    }
                }
            }
        }

        /// <summary>
        /// One bar, a circle of the slab's BarDiameter.
        /// </summary>
        public class LorvaraGSlabBar : GCircle
        {
        }

        private readonly GRectangle m_TopSlabLine = GRectangle.CreateRectangle();
        private readonly LorvaraGStud m_StudInfo = new LorvaraGStud();
        private readonly GMesh m_Mesh = new GMesh();
        private readonly List<Vector3> m_StudLocations = new List<Vector3>();
        private readonly List<Vector3> m_BarLocations = new List<Vector3>();
        private LorvaraGDeckProfile m_Deck;

        public double SlabLength { get; set; }
        public double TotalDepth { get; set; }
        public double MeshOffset { get; set; }
        public double DeckOffset { get; set; }
        public double BarDiameter { get; set; }

        /// <summary>
        /// Fibre hatch of the concrete; null for none. It takes the place of Brush.
        /// </summary>
        public HatchBrush HatchBrush { get; set; }

        /// <summary>
        /// The top line; its Width is the slab length.
        /// </summary>
        public GRectangle TopSlabLine
        {
            get { return m_TopSlabLine; }
        }

        /// <summary>
        /// The stud template: each stud drawn copies its sizes, and none is drawn while it is not
        /// Visible.
        /// </summary>
        public LorvaraGStud StudInfo
        {
            get { return m_StudInfo; }
        }

        public GMesh Mesh
        {
            get { return m_Mesh; }
        }

        public LorvaraGDeckProfile Deck
        {
            get { return m_Deck; }
            set { m_Deck = value; }
        }

        /// <summary>
        /// Stud feet; each stud stands up from its foot.
        /// </summary>
        public List<Vector3> StudLocations
        {
            get { return m_StudLocations; }
        }

        /// <summary>
        /// Bar centres.
        /// </summary>
        public List<Vector3> BarLocations
        {
            get { return m_BarLocations; }
        }

        public void UpdateGeometry()
        {
            RemoveAllChildren();

            // The concrete runs from the top line down to the upper edge of the deck.
            GPolyline concrete = GPolyline.CreatePolyline();
            AddChild(concrete);
            concrete.AddPoints(ConcreteOutline().ToArray(), GCoordinateSystem.View);
            concrete.Closed = true;
            concrete.Brush = (Brush)HatchBrush ?? Brush;
            concrete.Pen = Pen;
            concrete.Pickable = false;

            AddChild(m_TopSlabLine);

            if (m_Deck != null)
            {
                AddChild(m_Deck);
                m_Deck.SetOrigin(0, DeckOffset, GCoordinateSystem.View);
            }

            AddChild(m_Mesh);
            m_Mesh.UpdateGeometry(MeshOffset);
            m_Mesh.Brush = Brushes.Black;
            m_Mesh.Pen = Pens.Black;

            foreach (Vector3 location in m_BarLocations)
            {
                var bar = new LorvaraGSlabBar();
                AddChild(bar);
                bar.Diameter = BarDiameter;
                bar.SetCenter(location.X, location.Y, GCoordinateSystem.View);
                bar.Brush = Brushes.Black;
                bar.Pen = Pens.Black;
            }

            if (!m_StudInfo.Visible)
                return;
            foreach (Vector3 location in m_StudLocations)
            {
                var stud = new LorvaraGStud();
                AddChild(stud);
                stud.TotalDepth = m_StudInfo.TotalDepth;
                stud.Diameter = m_StudInfo.Diameter;
                stud.HeadDiameter = m_StudInfo.HeadDiameter;
                stud.HeadThk = m_StudInfo.HeadThk;
                stud.Pickable = m_StudInfo.Pickable;
                stud.UpdateGeometry();
                stud.SetOrigin(location.X, location.Y, GCoordinateSystem.View);
                stud.Pen = Pens.Black;
            }
        }

        /// <summary>
        /// The top corners, then the upper envelope of the deck from right to left. Where the deck
        /// does not reach, the concrete goes down to TotalDepth.
        /// </summary>
        private List<Vector3> ConcreteOutline()
        {
            var outline = new List<Vector3> { new Vector3(0, 0), new Vector3(SlabLength, 0) };
            var xs = new SortedSet<double> { 0, SlabLength };
            if (m_Deck != null)
            {
                // Each break is sampled just left and right of it, so a step in the envelope
                // (the overhang of a re-entrant rib) stays a step.
                foreach (Vector3[] s in m_Deck.Segments)
                {
                    foreach (Vector3 p in s)
                    {
                        if (p.X - 1e-3 > 0 && p.X - 1e-3 < SlabLength) xs.Add(p.X - 1e-3);
                        if (p.X + 1e-3 > 0 && p.X + 1e-3 < SlabLength) xs.Add(p.X + 1e-3);
                    }
                }
            }
            foreach (double x in xs.Reverse())
                outline.Add(new Vector3(x, DeckTop(x)));
            return outline;
        }

        private double DeckTop(double x)
        {
            double top = TotalDepth;
            if (m_Deck == null)
                return top;
            foreach (Vector3[] s in m_Deck.Segments)
            {
                double x0 = Math.Min(s[0].X, s[1].X), x1 = Math.Max(s[0].X, s[1].X);
                if (x < x0 || x > x1)
                    continue;
                double y = x1 - x0 < 1e-9
                    ? Math.Min(s[0].Y, s[1].Y)
                    : s[0].Y + (s[1].Y - s[0].Y) * (x - s[0].X) / (s[1].X - s[0].X);
                top = Math.Min(top, y + DeckOffset);
            }
            return top;
        }
    }
}
