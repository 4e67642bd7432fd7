/*
 * Draws a structural grid: a light-gray border, vertical grid lines (X lines) and horizontal grid
 * lines (Y lines), each with a labelled circle on an extension line, and optional linear
 * dimensions between neighbouring lines. Lines are sized from the border when they are added, so
 * the grid size and label settings must be set before AddXGridLine or AddYGridLine is called.
 * Update first places each line's extension, circle and label, then clears and rebuilds all
 * dimensions inside the child container m_Dims. The label side decides which end of each line
 * carries both its label and the dimensions.
 */
using GLib;
using GLib.GDrawing.GElement;
using Lorvara.Graphics.Dimensions;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Lorvara.Graphics
{
	public class LorvaraGGrid : GCompositeElement
	{
        /// <summary>
        /// Top or Bottom picks which end of the X lines carries the labels and dimensions; Left or
        /// Right does the same for the Y lines.
        /// </summary>
        public enum GGridLableSide
        {
            TopLeft,
            TopRight,
            BottomLeft,
            BottomRight,
        }
		/// <summary>
		/// The border's Width and Height give the length of each line created afterwards.
		/// </summary>
		private readonly GRectangle m_Border;
		/// <summary>
		/// Holds only dimension elements; AddDimensions empties and refills it.
		/// </summary>
		private readonly GCompositeElement m_Dims;
		/// <summary>
		/// Kept in the order added: dimensions join each adjacent pair, and the last entry is the
		/// base for a fromLast offset.
		/// </summary>
		private readonly List<LorvaraGGrid.LorvaraGGridLine> m_XLines;
		private readonly List<LorvaraGGrid.LorvaraGGridLine> m_YLines;
		protected double m_ArrowSize;
		protected double m_DimensionLineGap;
		protected double m_ExtensionLineExtension;
		protected double m_ExtensionLineLenght;
		protected double m_ExtensionLineOffset;
		private LorvaraGGrid.GGridLableSide m_LableSide;
		private double m_LableCircleDiameter;
		private bool m_ShowDimension;

		/// <summary>
		/// Changes only the border. Lines that were already added keep the length AddLine gave
		/// them.
		/// </summary>
		public double GridWidth
		{
			get
			{
				return this.m_Border.Width;
			}
			set
			{
				this.m_Border.Width = value;
			}
		}

		public override bool Transparant
		{
			get
			{
				return this.m_Border.Transparant;
			}
			set
			{
				this.m_Border.Transparant = value;
			}
		}

		public double GridHeight
		{
			get
			{
				return this.m_Border.Height;
			}
			set
			{
                this.m_Border.Height = value;
			}
		}

		/// <summary>
		/// Pushes the new side to every existing line. Their extension lines move only on the next
		/// Update.
		/// </summary>
		public LorvaraGGrid.GGridLableSide LableSide
		{
			get
			{
				return this.m_LableSide;
			}
			set
			{
				this.m_LableSide = value;
				int index = 0;
				while (index < this.m_XLines.Count)
				{
					this.m_XLines[index].LableSide = this.m_LableSide;
					++index;
				}
				for (int yIndex = 0; yIndex < this.m_YLines.Count; ++yIndex)
					this.m_YLines[yIndex].LableSide = this.m_LableSide;
			}
		}

		/// <summary>
		/// Read when a line is created and on each AddDimensions. The constructor does not set it,
		/// so it starts at 0.
		/// </summary>
		public double ExtensionLineLenght
		{
			get
			{
				return this.m_ExtensionLineLenght;
			}
			set
			{
				this.m_ExtensionLineLenght = value;
			}
		}

		/// <summary>
		/// When false, Update skips rebuilding the dimensions, and any dimensions built by an
		/// earlier Update remain.
		/// </summary>
		public bool ShowDimension
		{
			get
			{
				return this.m_ShowDimension;
			}
			set
			{
				this.m_ShowDimension = value;
			}
		}

		/// <summary>
		/// Copied to each line's circle only at creation; starts at 0.
		/// </summary>
		public double LableCircleDiameter
		{
			get
			{
				return this.m_LableCircleDiameter;
			}
			set
			{
				this.m_LableCircleDiameter = value;
			}
		}

		public double ExtensionLineOffset
		{
			get
			{
				return this.m_ExtensionLineOffset;
			}
			set
			{
				this.m_ExtensionLineOffset = value;
			}
		}

		public double ExtensionLineExtension
		{
			get
			{
				return this.m_ExtensionLineExtension;
			}
			set
			{
				this.m_ExtensionLineExtension = value;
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

		public double DimensionLineGap
		{
			get
			{
				return this.m_DimensionLineGap;
			}
			set
			{
				this.m_DimensionLineGap = value;
			}
		}

		/// <summary>
		/// The border and the dimension container are added before any grid line, so they come
		/// first among the children.
		/// </summary>
		public LorvaraGGrid()
		{
			this.m_Border = new GRectangle();
			this.m_Border.Brush = Brushes.LightGray;
			this.AddChild(this.m_Border);
			this.m_Dims = new GCompositeElement();
			this.AddChild(this.m_Dims);

			this.m_XLines = new List<LorvaraGGrid.LorvaraGGridLine>();
			this.m_YLines = new List<LorvaraGGrid.LorvaraGGridLine>();
			this.m_ArrowSize = 10.0;
			this.m_DimensionLineGap = 10.0;
			this.m_ExtensionLineExtension = 10.0;
			this.m_ExtensionLineOffset = 10.0;
			this.m_LableSide = LorvaraGGrid.GGridLableSide.BottomLeft;
			this.m_ShowDimension = true;
		}

		/// <summary>
		/// With fromLast, x is an offset from the previous X line's start X. For example, adding
		/// 500 after a line at 0 gives 500; adding 300 more gives 800. Without it, or with no lines
		/// yet, x is absolute.
		/// </summary>
		public void AddXGridLine(double x, string lable, bool fromLast)
		{
			if (fromLast && this.m_XLines.Count > 0)
				x += this.m_XLines[this.m_XLines.Count - 1].GetStartPoint(GCoordinateSystem.View).X;
			this.m_XLines.Add(this.AddLine(true, lable, x));
		}

		public void AddYGridLine(double y, string lable, bool fromLast)
		{
			if (fromLast && this.m_YLines.Count > 0)
				y += this.m_YLines[this.m_YLines.Count - 1].GetStartPoint(GCoordinateSystem.View).Y;
			this.m_YLines.Add(this.AddLine(false, lable, y));
		}

		/// <summary>
		/// Adds the line as a child before initialising it, then sets its origin in view
		/// coordinates at the given distance. In its local coordinates it runs from (0,0) to the
		/// border's height (X lines) or width (Y lines).
		/// </summary>
		private LorvaraGGridLine AddLine(bool XDir, string lable, double dis)
		{
			var l = new LorvaraGGridLine();
			this.AddChild(l);
			l.Initilize(XDir, this.ExtensionLineLenght, this.LableCircleDiameter, lable, this.LableSide);
			if (XDir)
			{
				l.SetOrigin(new Vector3(dis, 0.0), GCoordinateSystem.View);
				l.SetStartPoint(0.0, 0.0, GCoordinateSystem.Local);
				l.SetEndPoint(new Vector3(0.0, this.m_Border.Height), GCoordinateSystem.Local);
			}
			else
			{
				l.SetOrigin(new Vector3(0.0, dis), GCoordinateSystem.View);
				l.SetStartPoint(0.0, 0.0, GCoordinateSystem.Local);
				l.SetEndPoint(new Vector3(this.m_Border.Width, 0.0), GCoordinateSystem.Local);
			}
			return l;
		}

		/// <summary>
		/// Lines are updated before the dimensions are rebuilt, although the dimension points come
		/// from the line start and end points rather than from the extension lines.
		/// </summary>
		public void Update()
		{
			for (int index = 0; index < this.m_XLines.Count; ++index)
				this.m_XLines[index].Update();
			for (int index = 0; index < this.m_YLines.Count; ++index)
				this.m_YLines[index].Update();
			if (!this.m_ShowDimension)
				return;
			this.AddDimensions();
		}

		/// <summary>
		/// n lines in one direction give n-1 dimensions; with zero or one line none are made. For X
		/// lines at 0 and 500, a height of 1000, an extension length of 200 and a bottom label
		/// side: the extension points are (0,1000) and (500,1000), the definition Y is 1100, and
		/// the text is "500". The dimension line thus sits halfway between the grid edge and the
		/// label circles.
		/// </summary>
		private void AddDimensions()
		{
			this.m_Dims.RemoveAllChildren();
			this.m_Dims.SetOrigin(0.0, 0.0, GCoordinateSystem.View);
			for (int index = 0; index < this.m_XLines.Count - 1; ++index)
			{
				LorvaraGGridLine line1 = this.m_XLines[index];
				LorvaraGGridLine line2 = this.m_XLines[index + 1];
				Vector3 endPoint1 = line1.GetEndPoint(GCoordinateSystem.View);
				Vector3 endPoint2 = line2.GetEndPoint(GCoordinateSystem.View);
				Vector3 startPoint1 = line1.GetStartPoint(GCoordinateSystem.View);
				Vector3 point = line2.GetStartPoint(GCoordinateSystem.View);
				var dim = new LorvaraGDimLinear();
				this.m_Dims.AddChild(dim);
				dim.SetOrigin(0.0, 0.0, GCoordinateSystem.View);
				dim.Angle = 0.0;
				dim.ExtensionLineExtension = this.ExtensionLineExtension;
				dim.ExtensionLineOffset = this.ExtensionLineOffset;
				dim.ArrowSize = this.ArrowSize;
				dim.DimensionLineGap = this.DimensionLineGap;
				// Top sides use the start points at Y 0 and put the dimension line at minus half
				// the extension length.
				if (this.LableSide == GGridLableSide.TopLeft || this.LableSide == GGridLableSide.TopRight)
				{
					dim.SetExtensionPoint1(startPoint1, GCoordinateSystem.View);
					dim.SetExtensionPoint2(point, GCoordinateSystem.View);
					dim.SetDefinitionPoint(new Vector3(0.0, -this.ExtensionLineLenght / 2.0), GCoordinateSystem.View);
				}
				// Bottom sides use the end points and put the dimension line half the extension
				// length beyond them.
				if (this.LableSide == GGridLableSide.BottomLeft || this.LableSide == GGridLableSide.BottomRight)
				{
					dim.SetExtensionPoint1(endPoint1, GCoordinateSystem.View);
					dim.SetExtensionPoint2(endPoint2, GCoordinateSystem.View);
					dim.SetDefinitionPoint(new Vector3(0.0, endPoint1.Y + this.ExtensionLineLenght / 2.0), GCoordinateSystem.View);
				}
				// The text is the start-to-start distance in default double formatting, so it is
				// unrounded.
				dim.DimText = startPoint1.Distance(point).ToString();
				dim.Update(true);
			}
			for (int index = 0; index < this.m_YLines.Count - 1; ++index)
			{
				LorvaraGGridLine line1 = this.m_YLines[index];
				LorvaraGGridLine line2 = this.m_YLines[index + 1];
				Vector3 endPoint1 = line1.GetEndPoint(GCoordinateSystem.View);
				Vector3 endPoint2 = line2.GetEndPoint(GCoordinateSystem.View);
				Vector3 startPoint1 = line1.GetStartPoint(GCoordinateSystem.View);
				Vector3 point = line2.GetStartPoint(GCoordinateSystem.View);
				var dim = new LorvaraGDimLinear();
				this.m_Dims.AddChild(dim);
				dim.SetOrigin(0.0, 0.0, GCoordinateSystem.View);
				// A quarter turn (π/2) makes these dimensions measure along Y, while TextAngle 0
				// keeps their text horizontal.
				dim.Angle = 1.5707963267948966;
				dim.TextAngle = 0.0;
				dim.ExtensionLineExtension = this.ExtensionLineExtension;
				dim.ExtensionLineOffset = this.ExtensionLineOffset;
				dim.ArrowSize = this.ArrowSize;
				dim.DimensionLineGap = this.DimensionLineGap;
				// Left sides use the start points at X 0; right sides use the end points,
				// mirroring the X-line cases.
				if (this.LableSide == GGridLableSide.TopLeft || this.LableSide == GGridLableSide.BottomLeft)
				{
					dim.SetExtensionPoint1(startPoint1, GCoordinateSystem.View);
					dim.SetExtensionPoint2(point, GCoordinateSystem.View);
					dim.SetDefinitionPoint(new Vector3(-this.ExtensionLineLenght / 2.0, 0.0), GCoordinateSystem.View);
				}
				if (this.LableSide == GGridLableSide.TopRight || this.LableSide == GGridLableSide.BottomRight)
				{
					dim.SetExtensionPoint1(endPoint1, GCoordinateSystem.View);
					dim.SetExtensionPoint2(endPoint2, GCoordinateSystem.View);
					dim.SetDefinitionPoint(new Vector3(endPoint1.X + this.ExtensionLineLenght / 2.0, 0.0), GCoordinateSystem.View);
				}
				dim.DimText = startPoint1.Distance(point).ToString();
				dim.Update(true);
			}
		}

		/// <summary>
		/// One grid line plus its extension line, label circle and label text, all kept as its
		/// children.
		/// </summary>
		public class LorvaraGGridLine : GLine
		{
			private string m_TextContent = "";
			private bool m_XDir = true;
			private GLine m_ExtensionLine;
			private double m_ExtensionLineLenght;
			private GText m_Lable;
			private GCircle m_lblCircle;
			private LorvaraGGrid.GGridLableSide m_LableSide;

			/// <summary>
			/// Must run before Update, which uses the elements created here. The extension line is
			/// placed behind the circle so the circle's fill covers its end.
			/// </summary>
			public void Initilize(bool xDir, double extensionLineLenght, double lableCircleDia, string lable, LorvaraGGrid.GGridLableSide lableSide)
			{
				this.m_lblCircle = new GCircle();
				this.AddChild(this.m_lblCircle);
				this.m_lblCircle.Diameter = lableCircleDia;
				this.m_lblCircle.Transparant = false;
				this.m_lblCircle.Brush = Brushes.AliceBlue;
				this.m_ExtensionLine = new GLine();
				this.AddChild(this.m_ExtensionLine);
				this.m_ExtensionLineLenght = extensionLineLenght;
				this.m_ExtensionLine.MoveInBackOf(this.m_lblCircle);
				this.m_Lable = new GText();
				this.AddChild(this.m_Lable);
				this.m_Lable.Text = lable;
				this.m_Lable.Pickable = false;
				this.XDir = xDir;
				this.m_LableSide = lableSide;
			}

			public bool XDir
			{
				get
				{
					return this.m_XDir;
				}
				set
				{
					this.m_XDir = value;
				}
			}

			public string TextContent
			{
				get
				{
					return this.m_TextContent;
				}
				set
				{
					this.m_TextContent = value;
				}
			}

			public LorvaraGGrid.GGridLableSide LableSide
			{
				get
				{
					return this.m_LableSide;
				}
				set
				{
					this.m_LableSide = value;
				}
			}

			/// <summary>
			/// Places the extension line at the labelled end, running the extension length outward
			/// along the line's own direction: the start end goes toward negative coordinates and
			/// the end point toward positive ones.
			/// </summary>
			public void Update()
			{
				Vector3 startPoint = this.GetStartPoint(GCoordinateSystem.Local);
				Vector3 endPoint = this.GetEndPoint(GCoordinateSystem.Local);
				if (this.XDir && (this.m_LableSide == GGridLableSide.TopLeft ||
                    this.m_LableSide == GGridLableSide.TopRight))
				{
					this.m_ExtensionLine.SetOrigin(startPoint.X, startPoint.Y, GCoordinateSystem.View);
					this.m_ExtensionLine.SetEndPoint(0.0, -this.m_ExtensionLineLenght, GCoordinateSystem.Local);
				}
				else if (this.XDir && (this.m_LableSide == GGridLableSide.BottomLeft||
                    this.m_LableSide == GGridLableSide.BottomRight))
				{
					this.m_ExtensionLine.SetOrigin(endPoint.X, endPoint.Y, GCoordinateSystem.View);
					this.m_ExtensionLine.SetEndPoint(0.0, this.m_ExtensionLineLenght, GCoordinateSystem.Local);
				}
				if (!this.XDir && (this.m_LableSide == GGridLableSide.TopLeft ||
                    this.m_LableSide == GGridLableSide.BottomLeft))
				{
					this.m_ExtensionLine.SetOrigin(startPoint.X, startPoint.Y, GCoordinateSystem.View);
					this.m_ExtensionLine.SetEndPoint(-this.m_ExtensionLineLenght, 0.0, GCoordinateSystem.Local);
				}
				else if (!this.XDir && (this.m_LableSide == GGridLableSide.TopRight ||
                    this.m_LableSide == GGridLableSide.BottomRight))
				{
					this.m_ExtensionLine.SetOrigin(endPoint.X, endPoint.Y, GCoordinateSystem.View);
					this.m_ExtensionLine.SetEndPoint(this.m_ExtensionLineLenght, 0.0, GCoordinateSystem.Local);
				}
				// The circle and the label share the extension line's far end, so the label sits
				// inside the circle.
				Vector3 endPoint1 = this.m_ExtensionLine.GetEndPoint(GCoordinateSystem.View);
				this.m_lblCircle.SetCenter(endPoint1.X, endPoint1.Y, GCoordinateSystem.View);
				this.m_Lable.OffsetTo(endPoint1.X, endPoint1.Y, GCoordinateSystem.View);
			}
		}
	}
}
