// Stand-in for the outside GLib drawing library (GLib.GEditor): a user control that hosts the
// drawing canvas.
using System.Windows.Forms;
using GLib.GDrawing;

namespace GLib
{
    public class GEditor : UserControl
    {
        private readonly GDrawingCanvas m_DrawingCanvas;

        public GEditor()
        {
            m_DrawingCanvas = new GDrawingCanvas();
            m_DrawingCanvas.Dock = DockStyle.Fill;
            Controls.Add(m_DrawingCanvas);
        }

        public GDrawingCanvas DrawingCanvas { get { return m_DrawingCanvas; } }
    }
}
