/*
 * Base for the load drawings: a container holding the label text and the arrow size that the point
 * and distributed loads read when they rebuild their children. Arrow size starts at zero.
 */
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics.Loads
{
	public class LorvaraGLoad : GElementContainer
	{
        protected double m_ArrowSize = 0.0;
        protected string m_Text;

        public string Text
        {
          get
          {
            return this.m_Text;
          }
          set
          {
            this.m_Text = value;
          }
        }

        public double ArrowSize
        {
          get
          {
            return this.m_ArrowSize;
          }
          set
          {
            this.m_ArrowSize = value;
          }
        }
	}
}
