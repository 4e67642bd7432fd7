// Stand-in for the outside GLib drawing library (GLib.GDrawing.GElement): containers, composites
// and layers of the scene graph.
using System.Collections.Generic;

namespace GLib.GDrawing.GElement
{
    /// <summary>An element that groups children.</summary>
    public class GElementContainer : GElementBase
    {
    }

    /// <summary>
    /// A group whose Pen and Brush reach its children. It is picked as a whole; the child that was
    /// hit is kept in SelectedChildElement.
    /// </summary>
    public class GCompositeElement : GElementContainer
    {
        private GElementBase m_SelectedChildElement;

        /// <summary>True: only pickable children count when the composite is hit.</summary>
        public bool ChildrenPickable { get; set; }

        public GElementBase SelectedChildElement
        {
            get { return m_SelectedChildElement; }
            internal set { m_SelectedChildElement = value; }
        }

        public void Reset()
        {
            RemoveAllChildren();
        }

        internal override GElementBase Pick(Vector3 world, double worldTol, out GElementBase hitChild)
        {
            hitChild = null;
            if (!Visible || !Pickable) return null;
            List<GElementBase> children = ChildList;
            for (int i = children.Count - 1; i >= 0; i--)
            {
                GElementBase child = children[i];
                if (ChildrenPickable && !child.Pickable) continue;
                if (child.HitsTree(world, worldTol))
                {
                    hitChild = child;
                    return this;
                }
            }
            return null;
        }
    }

    /// <summary>A drawing layer: searched when picking, never picked itself.</summary>
    public class GLayer : GCompositeElement
    {
        /// <summary>Nominal width in world units.</summary>
        public double Width { get; set; }

        internal override GElementBase Pick(Vector3 world, double worldTol, out GElementBase hitChild)
        {
            hitChild = null;
            if (!Visible) return null;
            List<GElementBase> children = ChildList;
            for (int i = children.Count - 1; i >= 0; i--)
            {
                GElementBase picked = children[i].Pick(world, worldTol, out hitChild);
                if (picked != null) return picked;
            }
            return null;
        }
    }
}
