// Stand-in for the outside GLib drawing library (GLib.GDrawing.GElement): the element base of the
// retained-mode scene graph. Points are kept in each element's local frame; a local affine
// transform (translate, rotate, scale) maps it into the parent frame; y points down as in GDI+.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

namespace GLib.GDrawing.GElement
{
    /// <summary>
    /// World, AbsoluteWorld, Presentation, ClientArea, GWorld, GCADOrigin and GScreen mean the
    /// world frame of the canvas root; View, GParent and Folder the element's parent frame; Local
    /// and GLocal the element's own frame.
    /// </summary>
    public enum GCoordinateSystem
    {
        World,
        AbsoluteWorld,
        Presentation,
        ClientArea,
        View,
        Local,
        Folder,
        GWorld,
        GCADOrigin,
        GLocal,
        GScreen,
        GParent
    }

    /// <summary>Affine map x' = A x + C y + E, y' = B x + D y + F.</summary>
    internal struct Affine
    {
        public double A, B, C, D, E, F;

        public static readonly Affine Identity = new Affine { A = 1, D = 1 };

        public static Affine Translation(double dx, double dy) { return new Affine { A = 1, D = 1, E = dx, F = dy }; }

        public static Affine Scaling(double s) { return new Affine { A = s, D = s }; }

        public static Affine Rotation(double deg)
        {
            double r = deg * Math.PI / 180.0, c = Math.Cos(r), s = Math.Sin(r);
            return new Affine { A = c, B = s, C = -s, D = c };
        }

        /// <summary>outer ∘ inner: inner is applied first.</summary>
        public static Affine operator *(Affine o, Affine i)
        {
            return new Affine
            {
                A = o.A * i.A + o.C * i.B,
                B = o.B * i.A + o.D * i.B,
                C = o.A * i.C + o.C * i.D,
                D = o.B * i.C + o.D * i.D,
                E = o.A * i.E + o.C * i.F + o.E,
                F = o.B * i.E + o.D * i.F + o.F
            };
        }

        public Affine Inverse()
        {
            double det = A * D - B * C;
            if (Math.Abs(det) < 1e-12) return Identity;
            return new Affine
            {
                A = D / det, B = -B / det, C = -C / det, D = A / det,
                E = (C * F - D * E) / det, F = (B * E - A * F) / det
            };
        }

        public Vector3 Apply(Vector3 p) { return new Vector3(A * p.X + C * p.Y + E, B * p.X + D * p.Y + F); }

        /// <summary>Mean length scale, used to turn world tolerances into local ones.</summary>
        public double ScaleFactor { get { return Math.Sqrt(Math.Abs(A * D - B * C)); } }

        public Matrix ToMatrix() { return new Matrix((float)A, (float)B, (float)C, (float)D, (float)E, (float)F); }
    }

    /// <summary>Running bounding box.</summary>
    internal sealed class Extent
    {
        public double MinX = double.MaxValue, MinY = double.MaxValue, MaxX = double.MinValue, MaxY = double.MinValue;
        /// <summary>No point, or a non-finite one: nothing to fit or to render.</summary>
        public bool IsEmpty { get { return !(MinX <= MaxX && MinY <= MaxY) || double.IsInfinity(Width + Height); } }
        public double Width { get { return MaxX - MinX; } }
        public double Height { get { return MaxY - MinY; } }

        public void Add(Vector3 p)
        {
            MinX = Math.Min(MinX, p.X); MinY = Math.Min(MinY, p.Y);
            MaxX = Math.Max(MaxX, p.X); MaxY = Math.Max(MaxY, p.Y);
        }
    }

    public class GElementBase
    {
        private readonly List<GElementBase> m_Children = new List<GElementBase>();
        private GElementBase m_Parent;
        internal Affine m_Local = Affine.Identity;
        private Pen m_Pen = Pens.Black;
        private Brush m_Brush;
        private bool m_Transparant;

        public object Tag { get; set; }
        public bool Pickable { get; set; } = true;
        public bool Draggable { get; set; } = true;
        public bool Visible { get; set; } = true;

        /// <summary>Outline pen; the caller's object is kept. Setting it reaches every descendant.</summary>
        public virtual Pen Pen
        {
            get { return m_Pen; }
            set
            {
                m_Pen = value;
                foreach (GElementBase child in m_Children) child.Pen = value;
            }
        }

        /// <summary>Fill brush, null for none. Setting it reaches every descendant.</summary>
        public virtual Brush Brush
        {
            get { return m_Brush; }
            set
            {
                m_Brush = value;
                foreach (GElementBase child in m_Children) child.Brush = value;
            }
        }

        /// <summary>True draws the outline only.</summary>
        public virtual bool Transparant
        {
            get { return m_Transparant; }
            set { m_Transparant = value; }
        }

        public ReadOnlyCollection<GElementBase> Children { get { return m_Children.AsReadOnly(); } }

        internal GElementBase Parent { get { return m_Parent; } }

        #region Tree

        /// <summary>Appends the element; an element that is already a child moves to the end.</summary>
        public void AddChild(GElementBase child)
        {
            AddChild(m_Children.Count, child);
        }

        public void AddChild(int index, GElementBase child)
        {
            if (child == null || child == this) return;
            if (child.m_Parent != null)
            {
                if (child.m_Parent == this && m_Children.IndexOf(child) < index) index--;
                child.m_Parent.RemoveChild(child);
            }
            index = Math.Max(0, Math.Min(index, m_Children.Count));
            m_Children.Insert(index, child);
            child.m_Parent = this;
        }

        public void RemoveChild(GElementBase child)
        {
            if (child != null && m_Children.Remove(child)) child.m_Parent = null;
        }

        public void RemoveAllChildren()
        {
            foreach (GElementBase child in m_Children) child.m_Parent = null;
            m_Children.Clear();
        }

        /// <summary>Moves this element to just before the other one in the parent's list.</summary>
        public void MoveInBackOf(GElementBase other)
        {
            if (m_Parent == null || other == null || other.m_Parent != m_Parent) return;
            GElementBase parent = m_Parent;
            parent.RemoveChild(this);
            parent.AddChild(parent.m_Children.IndexOf(other), this);
        }

        #endregion

        #region Frames

        private enum Frame { World, Parent, Local }

        private static Frame FrameOf(GCoordinateSystem sys)
        {
            switch (sys)
            {
                case GCoordinateSystem.View:
                case GCoordinateSystem.GParent:
                case GCoordinateSystem.Folder:
                    return Frame.Parent;
                case GCoordinateSystem.Local:
                case GCoordinateSystem.GLocal:
                    return Frame.Local;
                default:
                    return Frame.World;
            }
        }

        /// <summary>Parent frame to world; a missing parent counts as the identity.</summary>
        internal Affine ParentWorld { get { return m_Parent == null ? Affine.Identity : m_Parent.WorldTransform; } }

        internal Affine WorldTransform { get { return ParentWorld * m_Local; } }

        /// <summary>From the given system into this element's local frame.</summary>
        internal Vector3 ToLocal(Vector3 p, GCoordinateSystem sys)
        {
            switch (FrameOf(sys))
            {
                case Frame.World: return WorldTransform.Inverse().Apply(p);
                case Frame.Parent: return m_Local.Inverse().Apply(p);
                default: return p;
            }
        }

        /// <summary>From this element's local frame into the given system.</summary>
        internal Vector3 FromLocal(Vector3 p, GCoordinateSystem sys)
        {
            switch (FrameOf(sys))
            {
                case Frame.World: return WorldTransform.Apply(p);
                case Frame.Parent: return m_Local.Apply(p);
                default: return p;
            }
        }

        private Vector3 ToParent(Vector3 p, GCoordinateSystem sys)
        {
            return m_Local.Apply(ToLocal(p, sys));
        }

        public Vector3 ConvertToOrigin(Vector3 p, GCoordinateSystem sys)
        {
            return ConvertSysToSys(p, sys, GCoordinateSystem.GCADOrigin);
        }

        public Vector3 ConvertSysToSys(Vector3 p, GCoordinateSystem from, GCoordinateSystem to)
        {
            return FromLocal(ToLocal(p, from), to);
        }

        /// <summary>From fromSys of fromElem into toSys of this element.</summary>
        public Vector3 Convert(Vector3 p, GElementBase fromElem, GCoordinateSystem fromSys, GCoordinateSystem toSys)
        {
            Vector3 world = fromElem.FromLocal(fromElem.ToLocal(p, fromSys), GCoordinateSystem.World);
            return FromLocal(ToLocal(world, GCoordinateSystem.World), toSys);
        }

        #endregion

        #region Placement

        /// <summary>Places local (0,0) at (x, y) of the given system; rotation and scale stay.</summary>
        public void SetOrigin(double x, double y, GCoordinateSystem sys)
        {
            Vector3 p = ToParent(new Vector3(x, y), sys);
            m_Local.E = p.X;
            m_Local.F = p.Y;
        }

        public void SetOrigin(Vector3 p, GCoordinateSystem sys)
        {
            SetOrigin(p.X, p.Y, sys);
        }

        public void OffsetTo(double x, double y, GCoordinateSystem sys)
        {
            SetOrigin(x, y, sys);
        }

        public void OffsetTo(Vector3 p, GCoordinateSystem sys)
        {
            SetOrigin(p.X, p.Y, sys);
        }

        public void OffsetBy(double dx, double dy, GCoordinateSystem sys)
        {
            Vector3 d = ToParent(new Vector3(dx, dy), sys) - ToParent(new Vector3(0, 0), sys);
            m_Local.E += d.X;
            m_Local.F += d.Y;
        }

        /// <summary>Rotates by deg degrees about (cx, cy) of the given system.</summary>
        public void RotateBy(double deg, double cx, double cy, GCoordinateSystem sys)
        {
            Vector3 c = ToParent(new Vector3(cx, cy), sys);
            m_Local = Affine.Translation(c.X, c.Y) * Affine.Rotation(deg) * Affine.Translation(-c.X, -c.Y) * m_Local;
        }

        /// <summary>Rotates by deg degrees about the element's own origin.</summary>
        public void RotateInPlaceBy(double deg)
        {
            m_Local = m_Local * Affine.Rotation(deg);
        }

        public void ScaleBy(double factor)
        {
            m_Local = m_Local * Affine.Scaling(factor);
        }

        #endregion

        #region Drawing, extent and hit-testing

        /// <summary>Points in the local frame whose bounding box holds the element's own geometry.</summary>
        internal virtual IEnumerable<Vector3> OutlinePoints()
        {
            yield break;
        }

        internal virtual void DrawSelf(Graphics g) { }

        [ThreadStatic]
        private static double s_DeviceScale;

        /// <summary>
        /// The pen to draw with: like GDI+ on screen, a line never comes out thinner than one
        /// device pixel. A widened copy must be disposed by the caller when it differs from Pen.
        /// </summary>
        internal Pen DrawingPen()
        {
            Pen pen = Pen;
            if (pen == null || s_DeviceScale <= 0 || pen.Width * s_DeviceScale >= 1) return pen;
            var thin = (Pen)pen.Clone();
            thin.Width = (float)(1.0 / s_DeviceScale);
            return thin;
        }

        internal void ReleasePen(Pen pen)
        {
            if (pen != null && pen != Pen) pen.Dispose();
        }

        /// <summary>Own geometry under a local point; tol is in local units.</summary>
        internal virtual bool HitSelf(Vector3 p, double tol) { return false; }

        internal void Render(Graphics g, Affine parentToDevice)
        {
            if (!Visible) return;
            Affine m = parentToDevice * m_Local;
            using (Matrix mx = m.ToMatrix())
            {
                g.Transform = mx;
            }
            s_DeviceScale = m.ScaleFactor;
            DrawSelf(g);
            foreach (GElementBase child in m_Children)
                child.Render(g, m);
        }

        /// <summary>Invisible elements count too.</summary>
        internal void AddExtent(Extent ext, Affine parentToTarget)
        {
            Affine m = parentToTarget * m_Local;
            foreach (Vector3 p in OutlinePoints()) ext.Add(m.Apply(p));
            foreach (GElementBase child in m_Children) child.AddExtent(ext, m);
        }

        /// <summary>This element or a visible descendant lies under the world point.</summary>
        internal bool HitsTree(Vector3 world, double worldTol)
        {
            if (!Visible) return false;
            Affine wt = WorldTransform;
            double s = wt.ScaleFactor;
            if (HitSelf(wt.Inverse().Apply(world), s > 0 ? worldTol / s : worldTol)) return true;
            for (int i = m_Children.Count - 1; i >= 0; i--)
                if (m_Children[i].HitsTree(world, worldTol)) return true;
            return false;
        }

        /// <summary>
        /// The topmost pickable, visible element under the point. Layers are searched, never picked;
        /// a composite is picked as a whole and the hit child is handed back.
        /// </summary>
        internal virtual GElementBase Pick(Vector3 world, double worldTol, out GElementBase hitChild)
        {
            hitChild = null;
            if (!Visible || !Pickable) return null;
            return HitsTree(world, worldTol) ? this : null;
        }

        internal List<GElementBase> ChildList { get { return m_Children; } }

        /// <summary>Renders the subtree off-screen on a transparent bitmap: its extent × scale plus a margin.</summary>
        public Image ToImage(float scale)
        {
            const int margin = 5;
            var ext = new Extent();
            AddExtent(ext, Affine.Identity);
            if (ext.IsEmpty) return new Bitmap(1, 1, PixelFormat.Format32bppArgb);
            int w = Math.Max(1, Math.Min(8000, (int)Math.Ceiling(ext.Width * scale) + 2 * margin));
            int h = Math.Max(1, Math.Min(8000, (int)Math.Ceiling(ext.Height * scale) + 2 * margin));
            var bmp = new Bitmap(w, h, PixelFormat.Format32bppArgb);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.Transparent);
                g.SmoothingMode = SmoothingMode.AntiAlias;
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                Affine dev = Affine.Translation(margin - ext.MinX * scale, margin - ext.MinY * scale) * Affine.Scaling(scale);
                Render(g, dev);
            }
            return bmp;
        }

        #endregion
    }
}
