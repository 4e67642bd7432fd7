// Stand-in for the outside GLib drawing library (GLib.GDrawing): the WinForms canvas that paints
// the layers under a view transform, fits the drawing, and reports picks, hover and clicks.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using GLib.GDrawing.GElement;

namespace GLib.GDrawing
{
    public class GInputEventArgs : EventArgs
    {
        public GInputEventArgs(GElementBase pickedElement)
        {
            PickedElement = pickedElement;
        }

        /// <summary>The element under the mouse, or null.</summary>
        public GElementBase PickedElement { get; private set; }
    }

    public class GInputEventManager
    {
        public event EventHandler<GInputEventArgs> Click;
        public event EventHandler<GInputEventArgs> MouseMove;
        public event EventHandler<GInputEventArgs> MouseLeave;

        internal void RaiseClick(object sender, GElementBase e) { Click?.Invoke(sender, new GInputEventArgs(e)); }
        internal void RaiseMouseMove(object sender, GElementBase e) { MouseMove?.Invoke(sender, new GInputEventArgs(e)); }
        internal void RaiseMouseLeave(object sender, GElementBase e) { MouseLeave?.Invoke(sender, new GInputEventArgs(e)); }
    }

    public class GDrawingCanvas : Control
    {
        private const int FitMargin = 10;
        private const double PickPixels = 3;

        private readonly List<GLayer> m_Layers = new List<GLayer>();
        private readonly GInputEventManager m_InputEventManager = new GInputEventManager();
        private readonly ToolTip m_ToolTip = new ToolTip();
        private Affine m_View = Affine.Identity;
        private bool m_ShowAxes = true;
        private GElementBase m_Hovered;
        private GElementBase m_HoveredChild;

        public GDrawingCanvas()
        {
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint |
                     ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
        }

        public GInputEventManager InputEventManager { get { return m_InputEventManager; } }

        public bool AutoZoomToFitOnResize { get; set; }

        public void AddChild(GLayer layer)
        {
            if (layer != null && !m_Layers.Contains(layer)) m_Layers.Add(layer);
            Invalidate();
        }

        public void ShowAxes(bool show)
        {
            m_ShowAxes = show;
            Invalidate();
        }

        /// <summary>Fits the extent of every layer into the client area, keeping the aspect ratio.</summary>
        public void ZoomToFit()
        {
            var ext = new Extent();
            foreach (GLayer layer in m_Layers) layer.AddExtent(ext, Affine.Identity);
            double cw = ClientSize.Width - 2 * FitMargin, ch = ClientSize.Height - 2 * FitMargin;
            if (ext.IsEmpty || cw <= 0 || ch <= 0) return;
            double sx = ext.Width > 1e-9 ? cw / ext.Width : double.MaxValue;
            double sy = ext.Height > 1e-9 ? ch / ext.Height : double.MaxValue;
            double scale = Math.Min(sx, sy);
            if (scale == double.MaxValue) scale = 1;
            double midX = (ext.MinX + ext.MaxX) / 2, midY = (ext.MinY + ext.MaxY) / 2;
            m_View = Affine.Translation(ClientSize.Width / 2.0 - midX * scale, ClientSize.Height / 2.0 - midY * scale) * Affine.Scaling(scale);
            Invalidate();
        }

        internal Vector3 WorldToScreen(Vector3 world) { return m_View.Apply(world); }

        internal Vector3 ScreenToWorld(Point screen) { return m_View.Inverse().Apply(new Vector3(screen.X, screen.Y)); }

        private GElementBase PickAt(Point screen, out GElementBase hitChild)
        {
            hitChild = null;
            Vector3 world = ScreenToWorld(screen);
            double tol = PickPixels / Math.Max(1e-9, m_View.ScaleFactor);
            for (int i = m_Layers.Count - 1; i >= 0; i--)
            {
                GElementBase picked = m_Layers[i].Pick(world, tol, out hitChild);
                if (picked != null) return picked;
            }
            return null;
        }

        private static void Select(GElementBase picked, GElementBase child)
        {
            var composite = picked as GCompositeElement;
            if (composite != null && child != null) composite.SelectedChildElement = child;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            foreach (GLayer layer in m_Layers) layer.Render(g, m_View);
            g.ResetTransform();
            if (m_ShowAxes)
            {
                Vector3 o = WorldToScreen(new Vector3(0, 0));
                var p = new PointF((float)o.X, (float)o.Y);
                g.DrawLine(Pens.Red, p, new PointF(p.X + 20, p.Y));
                g.DrawLine(Pens.Green, p, new PointF(p.X, p.Y + 20));
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (AutoZoomToFitOnResize) ZoomToFit();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            GElementBase child;
            GElementBase picked = PickAt(e.Location, out child);
            if (picked != m_Hovered || child != m_HoveredChild)
            {
                // The leave goes out while SelectedChildElement still names the old child.
                if (m_Hovered != null) m_InputEventManager.RaiseMouseLeave(this, m_Hovered);
                m_Hovered = picked;
                m_HoveredChild = child;
                Select(picked, child);
                var rect = picked as GRectangle;
                m_ToolTip.SetToolTip(this, rect != null ? rect.Tooltip : null);
            }
            m_InputEventManager.RaiseMouseMove(this, picked);
            Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (m_Hovered != null)
            {
                m_InputEventManager.RaiseMouseLeave(this, m_Hovered);
                m_Hovered = null;
                m_HoveredChild = null;
                m_ToolTip.SetToolTip(this, null);
                Invalidate();
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            GElementBase child;
            GElementBase picked = PickAt(e.Location, out child);
            Select(picked, child);
            m_InputEventManager.RaiseClick(this, picked);
            Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) m_ToolTip.Dispose();
            base.Dispose(disposing);
        }
    }
}
