// Stand-in for the outside GLib drawing library (GLib.GDrawing.GElement): the drawable elements
// (line, polyline, arrow, text, rectangle, circle, arc, axes), drawn with System.Drawing.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace GLib.GDrawing.GElement
{
    internal static class Geometry
    {
        public static double SegmentDistance(Vector3 p, Vector3 a, Vector3 b)
        {
            Vector3 ab = b - a;
            double len2 = ab.X * ab.X + ab.Y * ab.Y;
            double t = len2 < 1e-12 ? 0 : ((p.X - a.X) * ab.X + (p.Y - a.Y) * ab.Y) / len2;
            t = Math.Max(0, Math.Min(1, t));
            return (p - (a + ab * t)).Magnitude;
        }

        public static PointF ToPointF(Vector3 p) { return new PointF((float)p.X, (float)p.Y); }

        public static double HalfPen(Pen pen) { return pen == null ? 0 : pen.Width / 2.0; }
    }

    public class GLine : GElementBase
    {
        private Vector3 m_Start;
        private Vector3 m_End;

        public static GLine CreateLine()
        {
            return new GLine();
        }

        public void SetStartPoint(Vector3 p, GCoordinateSystem sys) { m_Start = ToLocal(p, sys); }
        public void SetEndPoint(Vector3 p, GCoordinateSystem sys) { m_End = ToLocal(p, sys); }
        public void SetStartPoint(double x, double y, GCoordinateSystem sys) { SetStartPoint(new Vector3(x, y), sys); }
        public void SetEndPoint(double x, double y, GCoordinateSystem sys) { SetEndPoint(new Vector3(x, y), sys); }
        public Vector3 GetStartPoint(GCoordinateSystem sys) { return FromLocal(m_Start, sys); }
        public Vector3 GetEndPoint(GCoordinateSystem sys) { return FromLocal(m_End, sys); }

        public double GetLength()
        {
            return m_Start.Distance(m_End);
        }

        /// <summary>Projection onto the infinite line through the two points.</summary>
        public Vector3 GetNearestPointOnEntity(Vector3 p, GCoordinateSystem sys)
        {
            Vector3 q = ToLocal(p, sys);
            Vector3 d = m_End - m_Start;
            double len2 = d.X * d.X + d.Y * d.Y;
            if (len2 < 1e-12) return FromLocal(m_Start, sys);
            double t = ((q.X - m_Start.X) * d.X + (q.Y - m_Start.Y) * d.Y) / len2;
            return FromLocal(m_Start + d * t, sys);
        }

        internal override IEnumerable<Vector3> OutlinePoints()
        {
            yield return m_Start;
            yield return m_End;
        }

        internal override void DrawSelf(Graphics g)
        {
            Pen pen = DrawingPen();
            if (pen != null) g.DrawLine(pen, Geometry.ToPointF(m_Start), Geometry.ToPointF(m_End));
            ReleasePen(pen);
        }

        internal override bool HitSelf(Vector3 p, double tol)
        {
            return Geometry.SegmentDistance(p, m_Start, m_End) <= tol + Geometry.HalfPen(Pen);
        }
    }

    public class GPolyline : GElementBase
    {
        private readonly List<List<Vector3>> m_Figures = new List<List<Vector3>>();

        /// <summary>Closes every figure and lets a Brush fill it.</summary>
        public bool Closed { get; set; }

        public static GPolyline CreatePolyline()
        {
            return new GPolyline();
        }

        private List<Vector3> CurrentFigure()
        {
            if (m_Figures.Count == 0) m_Figures.Add(new List<Vector3>());
            return m_Figures[m_Figures.Count - 1];
        }

        /// <summary>Points in local coordinates.</summary>
        public void AddPoints(Vector3[] points)
        {
            AddPoints(points, GCoordinateSystem.GLocal);
        }

        public void AddPoints(Vector3[] points, GCoordinateSystem sys)
        {
            List<Vector3> figure = CurrentFigure();
            foreach (Vector3 p in points) figure.Add(ToLocal(p, sys));
            ReDraw();
        }

        public void AddPoints(PointF[] points, int unused, GCoordinateSystem sys)
        {
            List<Vector3> figure = CurrentFigure();
            foreach (PointF p in points) figure.Add(ToLocal(new Vector3(p.X, p.Y), sys));
            ReDraw();
        }

        /// <summary>A start equal to the current end continues the chain; otherwise a new figure starts.</summary>
        public void AddLine(double x1, double y1, double x2, double y2, GCoordinateSystem sys)
        {
            Vector3 a = ToLocal(new Vector3(x1, y1), sys);
            Vector3 b = ToLocal(new Vector3(x2, y2), sys);
            List<Vector3> figure = CurrentFigure();
            if (figure.Count > 0 && figure[figure.Count - 1].Distance(a) > 1e-9)
            {
                figure = new List<Vector3>();
                m_Figures.Add(figure);
            }
            if (figure.Count == 0) figure.Add(a);
            figure.Add(b);
            ReDraw();
        }

        public void Update()
        {
            ReDraw();
        }

        public void ClearAllPoints()
        {
            m_Figures.Clear();
            ReDraw();
        }

        public Vector3[] GetPoints(GCoordinateSystem sys)
        {
            var result = new List<Vector3>();
            foreach (List<Vector3> figure in m_Figures)
                foreach (Vector3 p in figure) result.Add(FromLocal(p, sys));
            return result.ToArray();
        }

        /// <summary>Called on every change of the geometry.</summary>
        protected virtual void ReDraw()
        {
        }

        /// <summary>Replaces the geometry with one figure of local points.</summary>
        internal void SetFigure(List<Vector3> points)
        {
            m_Figures.Clear();
            m_Figures.Add(points);
        }

        internal virtual bool IsFilled { get { return Closed && Brush != null && !Transparant; } }

        internal virtual Brush FillBrush { get { return Brush; } }

        private GraphicsPath BuildPath()
        {
            var path = new GraphicsPath();
            foreach (List<Vector3> figure in m_Figures)
            {
                if (figure.Count < 2) continue;
                path.StartFigure();
                var pts = new PointF[figure.Count];
                for (int i = 0; i < pts.Length; i++) pts[i] = Geometry.ToPointF(figure[i]);
                path.AddLines(pts);
                if (Closed) path.CloseFigure();
            }
            return path;
        }

        internal override IEnumerable<Vector3> OutlinePoints()
        {
            foreach (List<Vector3> figure in m_Figures)
                foreach (Vector3 p in figure) yield return p;
        }

        internal override void DrawSelf(Graphics g)
        {
            using (GraphicsPath path = BuildPath())
            {
                if (path.PointCount == 0) return;
                if (IsFilled)
                {
                    Brush fill = FillBrush;
                    g.FillPath(fill, path);
                    if (fill != Brush) fill.Dispose();
                }
                Pen pen = DrawingPen();
                if (pen != null) g.DrawPath(pen, path);
                ReleasePen(pen);
            }
        }

        internal override bool HitSelf(Vector3 p, double tol)
        {
            // A closed outline is hit inside as well, filled or not.
            if (Closed)
            {
                using (GraphicsPath path = BuildPath())
                {
                    if (path.PointCount > 0 && path.IsVisible(Geometry.ToPointF(p))) return true;
                }
            }
            double reach = tol + Geometry.HalfPen(Pen);
            foreach (List<Vector3> figure in m_Figures)
            {
                for (int i = 1; i < figure.Count; i++)
                    if (Geometry.SegmentDistance(p, figure[i - 1], figure[i]) <= reach) return true;
                if (Closed && figure.Count > 2 && Geometry.SegmentDistance(p, figure[figure.Count - 1], figure[0]) <= reach) return true;
            }
            return false;
        }
    }

    /// <summary>A filled arrow head, filled in its Pen colour.</summary>
    public class GArrow : GPolyline
    {
        /// <summary>Tip at the point (parent frame), pointing along angleRad, size long.</summary>
        public void SetData(Vector3 tip, double angleRad, double size)
        {
            Vector3 back = tip - Vector3.SetPolar(size, angleRad);
            Vector3 side = Vector3.SetPolar(size / 6.0, angleRad + Math.PI / 2);
            var points = new List<Vector3>
            {
                ToLocal(tip, GCoordinateSystem.View),
                ToLocal(back + side, GCoordinateSystem.View),
                ToLocal(back - side, GCoordinateSystem.View)
            };
            SetFigure(points);
            Closed = true;
            ReDraw();
        }

        internal override bool IsFilled { get { return Pen != null; } }

        internal override Brush FillBrush { get { return new SolidBrush(Pen.Color); } }
    }

    /// <summary>Text drawn centred on its origin, glyphs in TextBrush, Brush as background.</summary>
    public class GText : GElementBase
    {
        private static readonly Bitmap s_MeasureBitmap = new Bitmap(1, 1);
        private static readonly Graphics s_Measure = Graphics.FromImage(s_MeasureBitmap);

        private string m_Text = "";
        private Font m_Font = new Font(FontFamily.GenericSansSerif, 10f);
        private Brush m_TextBrush = Brushes.Black;

        public static GText CreateText()
        {
            return new GText();
        }

        public string Text
        {
            get { return m_Text; }
            set { m_Text = value ?? ""; }
        }

        /// <summary>The size is taken in world units.</summary>
        public Font Font
        {
            get { return m_Font; }
            set { if (value != null) m_Font = value; }
        }

        public Brush TextBrush
        {
            get { return m_TextBrush; }
            set { m_TextBrush = value; }
        }

        public double Width { get { return Measure().Width; } }

        public double Height { get { return Measure().Height; } }

        public void SetCenter(double x, double y, GCoordinateSystem sys)
        {
            SetOrigin(x, y, sys);
        }

        private Font WorldFont()
        {
            return new Font(m_Font.FontFamily, m_Font.Size, m_Font.Style, GraphicsUnit.Pixel);
        }

        private SizeF Measure()
        {
            if (m_Text.Length == 0) return SizeF.Empty;
            using (Font f = WorldFont())
            {
                lock (s_Measure) return s_Measure.MeasureString(m_Text, f);
            }
        }

        internal override IEnumerable<Vector3> OutlinePoints()
        {
            SizeF s = Measure();
            if (s.IsEmpty) yield break;
            yield return new Vector3(-s.Width / 2, -s.Height / 2);
            yield return new Vector3(s.Width / 2, s.Height / 2);
            yield return new Vector3(-s.Width / 2, s.Height / 2);
            yield return new Vector3(s.Width / 2, -s.Height / 2);
        }

        internal override void DrawSelf(Graphics g)
        {
            SizeF s = Measure();
            if (s.IsEmpty) return;
            var rect = new RectangleF(-s.Width / 2, -s.Height / 2, s.Width, s.Height);
            if (Brush != null) g.FillRectangle(Brush, rect);
            if (m_TextBrush == null) return;
            using (Font f = WorldFont())
            {
                g.DrawString(m_Text, f, m_TextBrush, rect.X, rect.Y);
            }
        }

        internal override bool HitSelf(Vector3 p, double tol)
        {
            SizeF s = Measure();
            return !s.IsEmpty && Math.Abs(p.X) <= s.Width / 2 + tol && Math.Abs(p.Y) <= s.Height / 2 + tol;
        }
    }

    public class GRectangle : GElementBase
    {
        private double m_X, m_Y;

        public double Width { get; set; }
        public double Height { get; set; }

        /// <summary>Fills with the Brush even when Transparant.</summary>
        public bool IsFilledArea { get; set; }

        /// <summary>Shown by the canvas while the mouse is over the rectangle.</summary>
        public string Tooltip { get; set; }

        public static GRectangle CreateRectangle()
        {
            return new GRectangle();
        }

        /// <summary>Top-left corner and size.</summary>
        public void SetData(double x, double y, double w, double h, GCoordinateSystem sys)
        {
            Vector3 a = ToLocal(new Vector3(x, y), sys);
            Vector3 b = ToLocal(new Vector3(x + w, y + h), sys);
            m_X = Math.Min(a.X, b.X);
            m_Y = Math.Min(a.Y, b.Y);
            Width = Math.Abs(b.X - a.X);
            Height = Math.Abs(b.Y - a.Y);
        }

        private bool IsFilled { get { return Brush != null && (IsFilledArea || !Transparant); } }

        internal override IEnumerable<Vector3> OutlinePoints()
        {
            yield return new Vector3(m_X, m_Y);
            yield return new Vector3(m_X + Width, m_Y + Height);
        }

        internal override void DrawSelf(Graphics g)
        {
            if (IsFilled && Width > 0 && Height > 0)
                g.FillRectangle(Brush, (float)m_X, (float)m_Y, (float)Width, (float)Height);
            Pen pen = DrawingPen();
            if (pen == null) return;
            if (Width > 0 && Height > 0)
                g.DrawRectangle(pen, (float)m_X, (float)m_Y, (float)Width, (float)Height);
            else
                g.DrawLine(pen, (float)m_X, (float)m_Y, (float)(m_X + Width), (float)(m_Y + Height));
            ReleasePen(pen);
        }

        internal override bool HitSelf(Vector3 p, double tol)
        {
            double reach = tol + Geometry.HalfPen(Pen);
            bool inside = p.X >= m_X - reach && p.X <= m_X + Width + reach && p.Y >= m_Y - reach && p.Y <= m_Y + Height + reach;
            if (!inside) return false;
            if (IsFilled) return true;
            return p.X <= m_X + reach || p.X >= m_X + Width - reach || p.Y <= m_Y + reach || p.Y >= m_Y + Height - reach;
        }
    }

    public class GCircle : GElementBase
    {
        private Vector3 m_Center;

        public double Diameter { get; set; }

        public void SetCenter(double x, double y, GCoordinateSystem sys)
        {
            m_Center = ToLocal(new Vector3(x, y), sys);
        }

        internal override IEnumerable<Vector3> OutlinePoints()
        {
            yield return m_Center - new Vector3(Diameter / 2, Diameter / 2);
            yield return m_Center + new Vector3(Diameter / 2, Diameter / 2);
        }

        internal override void DrawSelf(Graphics g)
        {
            var rect = new RectangleF((float)(m_Center.X - Diameter / 2), (float)(m_Center.Y - Diameter / 2), (float)Diameter, (float)Diameter);
            if (Brush != null && !Transparant) g.FillEllipse(Brush, rect);
            Pen pen = DrawingPen();
            if (pen != null) g.DrawEllipse(pen, rect);
            ReleasePen(pen);
        }

        internal override bool HitSelf(Vector3 p, double tol)
        {
            double d = p.Distance(m_Center);
            return d <= Diameter / 2 + tol && (Brush != null && !Transparant || d >= Diameter / 2 - tol);
        }
    }

    /// <summary>An arc on its bounding rectangle; angles in degrees as Graphics.DrawArc.</summary>
    public class GArc : GElementBase
    {
        private readonly double m_X, m_Y, m_W, m_H, m_Start, m_Sweep;
        private readonly bool m_Closed;

        public GArc(double x, double y, double w, double h, double startDeg, double sweepDeg, bool closed)
        {
            m_X = x; m_Y = y; m_W = w; m_H = h; m_Start = startDeg; m_Sweep = sweepDeg; m_Closed = closed;
        }

        internal override IEnumerable<Vector3> OutlinePoints()
        {
            yield return new Vector3(m_X, m_Y);
            yield return new Vector3(m_X + m_W, m_Y + m_H);
        }

        internal override void DrawSelf(Graphics g)
        {
            if (Pen == null || m_W <= 0 || m_H <= 0 || m_Sweep == 0) return;
            Pen pen = DrawingPen();
            if (m_Closed) g.DrawPie(pen, (float)m_X, (float)m_Y, (float)m_W, (float)m_H, (float)m_Start, (float)m_Sweep);
            else g.DrawArc(pen, (float)m_X, (float)m_Y, (float)m_W, (float)m_H, (float)m_Start, (float)m_Sweep);
            ReleasePen(pen);
        }

        internal override bool HitSelf(Vector3 p, double tol)
        {
            var c = new Vector3(m_X + m_W / 2, m_Y + m_H / 2);
            return Math.Abs(p.Distance(c) - m_W / 2) <= tol + Geometry.HalfPen(Pen);
        }
    }

    /// <summary>A local-frame marker; it draws nothing.</summary>
    public class GAxes : GElementBase
    {
    }
}
