using GLib.GDrawing.GElement;

namespace Lorvara.Graphics
{
    /// <summary>
    /// Base of the composite drawing elements (dimensions): a GLib composite, picked as a whole,
    /// whose Pen and Brush reach all its parts.
    /// </summary>
    public class LorvaraCompositeElement : GCompositeElement
    {
    }
}
