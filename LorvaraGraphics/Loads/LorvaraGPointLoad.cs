/*
 * Draws one point load as an arrow at Location, a tail line whose length is Value, and the label
 * text at the tail's far end. Update clears every child and rebuilds the drawing from the current
 * properties.
 */
using GLib;
using GLib.GDrawing.GElement;

namespace Lorvara.Graphics.Loads
{
	public class LorvaraGPointLoad : LorvaraGLoad
	{
		private double m_Value;
		private double m_Angle;
		private Vector3 m_Location;

		public Vector3 Location
		{
			get
			{
				return this.m_Location;
			}
			set
			{
				this.m_Location = value;
			}
		}

		public double Value
		{
			get
			{
				return this.m_Value;
			}
			set
			{
				this.m_Value = value;
			}
		}

		public double Angle
		{
			get
			{
				return this.m_Angle;
			}
			set
			{
				this.m_Angle = value;
			}
		}

		public void Update()
		{
            RemoveAllChildren();
			var eArrow = new GArrow();
            this.AddChild(eArrow);
            // Angle is divided by 180/π, so it is stored in degrees and turned into radians here.
            // For example, 90 becomes π/2.
            eArrow.SetData(this.m_Location, this.m_Angle/57.29577951308232, this.m_ArrowSize);
            GLine eLine = new GLine();
            this.AddChild(eLine);
            // The tail end lies Value units from Location, opposite the arrow's direction. The
            // line runs from there to Location, and the text is placed at that tail end.
            Vector3 xVec3 = this.m_Location + Vector3.SetPolar(this.m_Value, System.Math.PI + this.m_Angle/57.29577951308232);
            eLine.SetStartPoint(xVec3, GCoordinateSystem.Folder);
            eLine.SetEndPoint(this.m_Location, GCoordinateSystem.Folder);
            var eText = new GText();
            this.AddChild(eText);
            eText.Text = this.m_Text;
            eText.OffsetTo(xVec3, GCoordinateSystem.Folder);
		}
	}
}
