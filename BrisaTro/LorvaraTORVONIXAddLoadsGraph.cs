/*
 * Draws a fixed plan of a floor strip between two end supports, with a span dimension, and
 * overlays coloured rectangles for a model's additional parallel, perpendicular and point loads.
 * The constructor builds a GEditor, nests three load layers under a main layer on its canvas,
 * draws the static outline once and subscribes to canvas clicks. UpdateView is then called with a
 * model: it rewrites the dimension text, empties the load layers and adds one rectangle per load
 * through AddLoad, each tagged with its type and number. Clicking a tagged rectangle raises
 * SetFocus with that tag, and ToImage renders the outline and loads together.
 */
using TORVONIXDataModel;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using GLib;
using GLib.GDrawing;
using GLib.GDrawing.GElement;
using Lorvara.Graphics.Dimensions;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace BrisaTro
{
    public class LorvaraTORVONIXAddLoadsGraph : UserControl
    {
        /// <summary>
        /// Canvas taken from the GEditor built in the constructor; the editor, not this canvas, is
        /// what gets added to Controls.
        /// </summary>
        private GDrawingCanvas DrawingCanvas;

        /// <summary>
        /// Child of mainLayer with its origin at the world origin, so its children share the
        /// outline's world coordinates; every load rectangle UpdateView adds goes into this layer.
        /// </summary>
        private GLayer parallelLayer;
        /// <summary>
        /// Cleared on each UpdateView call together with the other two load layers.
        /// </summary>
        private GLayer pointLayer;
        private GLayer perpendicularLayer;
        /// <summary>
        /// Root layer on the canvas; it holds the outline, the dimension and the three load layers,
        /// and is the layer ToImage renders.
        /// </summary>
        private GLayer mainLayer;
        /// <summary>
        /// Dimension whose geometry is fixed once in DrawFloorRegion; UpdateView changes only its
        /// text.
        /// </summary>
        private LorvaraGDimLinear side1Dim = new LorvaraGDimLinear();

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Raised with a clicked load rectangle's tag string, such as Load_Parallel_3.
        /// </summary>
        public event SetFocusEventHandler SetFocus;

        public LorvaraTORVONIXAddLoadsGraph()
        {
            InitializeComponent();

            GEditor editor = new GEditor();
            this.DrawingCanvas = editor.DrawingCanvas;
            this.DrawingCanvas.BackColor = Color.FromArgb(255, 250, 241, 243);
            
            parallelLayer = new GLayer();
            parallelLayer.SetOrigin(0, 0, GCoordinateSystem.AbsoluteWorld);

            pointLayer = new GLayer();
            pointLayer.SetOrigin(0, 0, GCoordinateSystem.AbsoluteWorld);

            perpendicularLayer = new GLayer();
            perpendicularLayer.SetOrigin(0, 0, GCoordinateSystem.AbsoluteWorld);
            
            mainLayer = new GLayer();

            // Keeping the loads in child layers lets UpdateView clear them without touching the
            // outline drawn directly on mainLayer.
            mainLayer.AddChild(parallelLayer);
            mainLayer.AddChild(pointLayer);
            mainLayer.AddChild(perpendicularLayer);

            this.DrawingCanvas.AddChild(mainLayer);
            this.Controls.Add(editor);
            // Both the canvas's parent and the editor are docked so the drawing fills this control
            // as it resizes.
            this.DrawingCanvas.Parent.Dock = DockStyle.Fill;
            editor.Dock = DockStyle.Fill;

            this.DrawingCanvas.ShowAxes(false);

            this.DrawFloorRegion();

            this.AddEvents();
        }

        /// <summary>
        /// Draw floor region with beam supports.
        /// </summary>
        private void DrawFloorRegion()
        {
            //===============================================================
            // Left support.
            //===============================================================
            PointF[] points = new PointF[11];
            // The eleven points form one open path within x 0 to 5 and y 0 to 100: short strokes
            // near each end, an edge up x=0 and a return down the centre line x=2.5.
            points[0].X = 0f; points[0].Y = 5f;
            points[1].X = 5f; points[1].Y = 5f;
            points[2].X = 5f; points[2].Y = 0f;
            points[3].X = 2.5f; points[3].Y = 5f;
            points[4].X = 0f; points[4].Y = 0f;

            points[5].X = 0f; points[5].Y = 100f;
            points[6].X = 2.5f; points[6].Y = 95f;
            points[7].X = 5f; points[7].Y = 100f;
            points[8].X = 5f; points[8].Y = 95f;
            points[9].X = 2.5f; points[9].Y = 95f;
            points[10].X = 2.5f; points[10].Y = 5f;

            GPolyline polyline = GPolyline.CreatePolyline();
            polyline.Pen = new Pen(Color.Black, 0.1f);
            mainLayer.AddChild(polyline);
            polyline.AddPoints(points, 0, GCoordinateSystem.AbsoluteWorld);
            polyline.Update();
            polyline.Closed = false;
            polyline.Brush = Brushes.Black;
            polyline.Draggable = false;
            polyline.Pickable = false;

            GLine line = GLine.CreateLine();
            line.SetStartPoint(4.8, 5, GCoordinateSystem.AbsoluteWorld);
            line.SetEndPoint(4.8, 95, GCoordinateSystem.AbsoluteWorld);
            line.Pen = new Pen(Color.Black, 0.5f);
            line.Pen.DashStyle = DashStyle.Dash;
            line.Draggable = false;
            line.Pickable = false;

            //===============================================================
            // Right support.
            //===============================================================
            GPolyline polyline1 = GPolyline.CreatePolyline();

            PointF[] points1 = new PointF[11];
            // The right support mirrors the left about x=105: each x is 210 minus the matching
            // left x, so 5 becomes 205 and 2.5 becomes 207.5.
            points1[0].X = 210f; points1[0].Y = 5f;
            points1[1].X = 205f; points1[1].Y = 5f;
            points1[2].X = 205f; points1[2].Y = 0f;
            points1[3].X = 207.5f; points1[3].Y = 5f;
            points1[4].X = 210f; points1[4].Y = 0f;

            points1[5].X = 210f; points1[5].Y = 100f;
            points1[6].X = 207.5f; points1[6].Y = 95f;
            points1[7].X = 205f; points1[7].Y = 100f;
            points1[8].X = 205f; points1[8].Y = 95f;
            points1[9].X = 207.5f; points1[9].Y = 95f;
            points1[10].X = 207.5f; points1[10].Y = 5f;
            polyline1.Pen = new Pen(Color.Black, 0.1f);
            mainLayer.AddChild(polyline1);
            polyline1.AddPoints(points1, 0, GCoordinateSystem.AbsoluteWorld);

            polyline1.Update();
            polyline1.Closed = false;
            polyline1.Brush = Brushes.Black;
            polyline1.Draggable = false;
            polyline1.Pickable = false;
            
            line = GLine.CreateLine();
            // 210-4.8 mirrors the left dashed line's x=4.8, giving 205.2.
            line.SetStartPoint(210-4.8, 5, GCoordinateSystem.AbsoluteWorld);
            line.SetEndPoint(210-4.8, 95, GCoordinateSystem.AbsoluteWorld);
            line.Pen = new Pen(Color.Black, 0.5f);
            line.Pen.DashStyle = DashStyle.Dash;
            line.Draggable = false;
            line.Pickable = false;
            
            //===============================================================
            // Ground.
            //===============================================================
            GPolyline polyline3 = GPolyline.CreatePolyline();
            // Lower edge at y=5 from x=5 to x=205, the supports' inner edges, with a zigzag
            // dropping to y=0 and rising to y=10 between x=100 and x=110.
            polyline3.AddLine(5, 5, 100, 5, GCoordinateSystem.AbsoluteWorld);
            polyline3.AddLine(100, 5, 102.5, 0, GCoordinateSystem.AbsoluteWorld);
            polyline3.AddLine(102.5, 0, 107.5, 10, GCoordinateSystem.AbsoluteWorld);
            polyline3.AddLine(107.5, 10, 110, 5, GCoordinateSystem.AbsoluteWorld);
            polyline3.AddLine(110, 5, 205, 5, GCoordinateSystem.AbsoluteWorld);
            polyline3.Pen = new Pen(Color.Black, 0.5f);
            polyline3.Update();
            mainLayer.AddChild(polyline3);
            polyline3.Draggable = false;
            polyline3.Pickable = false;

            GPolyline polyline2 = GPolyline.CreatePolyline();
            // Same edge shifted up by 90 to y=95, so the strip lies between y=5 and y=95.
            polyline2.AddLine(5, 95, 100, 95, GCoordinateSystem.AbsoluteWorld);
            polyline2.AddLine(100, 95, 102.5, 90, GCoordinateSystem.AbsoluteWorld);
            polyline2.AddLine(102.5, 90, 107.5, 100, GCoordinateSystem.AbsoluteWorld);
            polyline2.AddLine(107.5, 100, 110, 95, GCoordinateSystem.AbsoluteWorld);
            polyline2.AddLine(110, 95, 205, 95, GCoordinateSystem.AbsoluteWorld);
            polyline2.Pen = new Pen(Color.Black, 0.5f);
            polyline2.Update();
            mainLayer.AddChild(polyline2);
            polyline2.Draggable = false;
            polyline2.Pickable = false;

            line = GLine.CreateLine();
            mainLayer.AddChild(line);
            line.SetStartPoint(210, 5, GCoordinateSystem.AbsoluteWorld);
            line.SetEndPoint(215, 5, GCoordinateSystem.AbsoluteWorld);
            line.Visible = false;
            
                        
            mainLayer.AddChild(this.side1Dim);
            this.side1Dim.Angle = 0;
            // Extension points sit on the two support centre lines, x=2.5 and x=207.5, and the
            // definition point at y=-5 places the dimension below the outline.
            this.side1Dim.SetDefinitionPoint(new Vector3(2.5, -5), GCoordinateSystem.AbsoluteWorld);
            this.side1Dim.SetExtensionPoint1(new Vector3(2.5, 0), GCoordinateSystem.AbsoluteWorld);
            this.side1Dim.SetExtensionPoint2(new Vector3(207.5, 0), GCoordinateSystem.AbsoluteWorld);
            this.side1Dim.ExtensionLineOffset = 0;
            this.side1Dim.ExtensionLineExtension = 5;
            this.side1Dim.ArrowSize = 5;
            this.side1Dim.SetFontSize(6.0f);
            this.side1Dim.Draggable = false;
            this.side1Dim.Pickable = false;
            this.side1Dim.Update(true);
        }

        #region IO Methods

        /// <summary>
        /// Convert this control to an Image.
        /// </summary>
        /// <returns>Image</returns>
        public Image ToImage()
        {
            // Rendering mainLayer puts the outline, the dimension and all load rectangles in one
            // image.
            return mainLayer.ToImage(1.5f);
        }

        #endregion

        /// <summary>
        /// Redraw the span dimension and the additional loads of the given model.
        /// </summary>
        public void UpdateView(LorvaraTORVONIXModelData model)
        {
            // Double spans use the longer of the two lengths, e.g. 6 and 8 give 8; any other span
            // type uses SpanLength1. A zero span makes the double divisions below give infinity or
            // NaN rather than throw.
            double span = LorvaraTORVONIXSpanType.DOUBLESPAN == model.SpanData.SpanType ? Math.Max(model.SpanData.SpanLength1, 
                model.SpanData.SpanLength2) : model.SpanData.SpanLength1;
            // ToString uses the current culture, so 7.5 can appear as 7,5 m.
            this.side1Dim.DimText = span.ToString() + " m";

            // Emptying all three layers first makes repeated calls replace the previous loads
            // instead of piling up.
            this.parallelLayer.RemoveAllChildren();
            this.perpendicularLayer.RemoveAllChildren();
            this.pointLayer.RemoveAllChildren();

            // Loads are gathered and drawn in the order parallel, perpendicular, point.
            List<LorvaraTORVONIXLoad> loads = new List<LorvaraTORVONIXLoad>();
            loads.AddRange(model.AdditionalParallelLoads);
            loads.AddRange(model.AdditionalPerpendicularLoads);
            loads.AddRange(model.AdditionalPointLoads);

            // A load whose Type matches none of the three branches gets no rectangle. Each branch
            // casts to the class matching Type, so a load whose Type disagrees with its class
            // throws InvalidCastException.
            foreach (LorvaraTORVONIXLoad l in loads)
            {
                // Get load size and location.
                if (l.Type == LorvaraTORVONIXLoad.AdditionalLoadType.Parallel) // Parallel load.
                {
                    LorvaraTORVONIXParallelLoad para = (LorvaraTORVONIXParallelLoad)l;
                    
                    // Distances scale by 0.2/span and shift by 2.5, the left support's centre
                    // line. Here height fills AddLoad's width parameter and width fills its
                    // height, so the rectangle runs along the span and is centred on y=50. With
                    // span=10, StartDistance=2, EndDistance=6, Width=50: size 5.08 by 1, x1=2.54,
                    // y1=49.5.
                    double height = (((para.EndDistance - para.StartDistance) * 0.2) / span) + 5;
                    double width = (para.Width * 0.2) / span;

                    double x1 = (para.StartDistance * 0.2) / span + 2.5;
                    double y1 = (100 - width) / 2;

                    // Add to canvas.
                    this.AddLoad(this.parallelLayer, l.Type, l.Number, l.Color, 
                        l.Name, l.SuperDeadComponent, l.LiveComponenet, height, 
                        width, x1, y1, model.DesignCode);
                }
                else if (l.Type == LorvaraTORVONIXLoad.AdditionalLoadType.Perpendicular) // Perpendicular load.
                {
                    LorvaraTORVONIXPerpendicularLoad perp = (LorvaraTORVONIXPerpendicularLoad)l;
                    
                    // x1 centres this width on Location. The call passes y1 (90) into AddLoad's
                    // height and height (5) into its y1, so the rectangle starts at y=5 with size
                    // 90, spanning the strip. With span=10, Width=50, Location=5: width 6, x1 =
                    // 0.1+2.5-3 = -0.4.
                    double width = (perp.Width * 0.2) / span + 5;
                    double y1 = 90;
                    
                    double x1 = (perp.Location * 0.2) / span + 2.5 - width / 2;
                    double height = 5;

                    // Add to canvas.
                    this.AddLoad(this.parallelLayer, l.Type, l.Number, l.Color, 
                        l.Name, l.SuperDeadComponent, l.LiveComponenet, width, 
                        y1, x1, height, model.DesignCode);
                }
                else if (l.Type == LorvaraTORVONIXLoad.AdditionalLoadType.Point) // Point load.
                {
                    LorvaraTORVONIXPointLoad point = (LorvaraTORVONIXPointLoad)l;

                    // Height fills AddLoad's width parameter and x1 subtracts half of it, centring
                    // the rectangle on Location; width is centred on y=50. With span=10,
                    // Length=20, Width=50, Location=5: height 5.4, x1 = 0.1+2.5-2.7 = -0.1,
                    // y1=49.5.
                    double height = (point.Length * 0.2) / span + 5;
                    double width = l.Width * 0.2 / span;

                    double x1 = point.Location * 0.2 / span + 2.5 - height / 2;
                    double y1 = (100 - width) / 2;

                    // Add to canvas.
                    this.AddLoad(this.parallelLayer, l.Type, l.Number, l.Color, 
                        l.Name, l.SuperDeadComponent, l.LiveComponenet, height, 
                        width, x1, y1, model.DesignCode);
                }
            }
            
            // Auto-fit on resize is switched on here, then the view is fitted to the canvas
            // contents.
            this.DrawingCanvas.AutoZoomToFitOnResize = true;
            this.DrawingCanvas.ZoomToFit();
        }

        private void AddLoad(GLayer layer, LorvaraTORVONIXLoad.AdditionalLoadType type, int number,
            string color, string name, double sdead, double live,
            double width, double height, double x1, double y1, LorvaraTORVONIXDesignCode designCode)
        {
            // Only exact zeros are dropped, e.g. a parallel or point load with Width 0 gives zero
            // height here; tiny or NaN sizes still pass.
            if (width == 0 || height == 0) return;

            // FromHtml accepts forms such as #RRGGBB or a colour name; a string it cannot parse
            // throws and stops the remaining loads in UpdateView.
            Color colour = ColorTranslator.FromHtml(color);

            GRectangle elem = GRectangle.CreateRectangle();
            layer.AddChild(elem);
            elem.Brush = new SolidBrush(colour);
            elem.Draggable = false;
            // Pickable so clicks can select it; the outline polylines and the dimension are set
            // non-pickable.
            elem.Pickable = true;
            // BS5950 uses the labels Live and Super-dead; every other design code uses Variable
            // and Permanent.
            string livetext = designCode == LorvaraTORVONIXDesignCode.BS5950? "Live" : "Variable";
            string permanenttext = designCode == LorvaraTORVONIXDesignCode.BS5950? "Super-dead" : "Permanent";
            elem.Tooltip = $"Name:{name}\n{permanenttext}:{sdead}\n{livetext}:{live}";
            elem.SetData(x1,y1, width, height, GCoordinateSystem.AbsoluteWorld);
            // The tag combines the enum name and load number, e.g. Load_Point_2, and is the string
            // OnCanvasClick passes to SetFocus.
            elem.Tag = $"Load_{type}_{number}";
        }

        /// <summary>
        /// Add events to the canvas.
        /// </summary>
        private void AddEvents()
        {
            DrawingCanvas.InputEventManager.Click += OnCanvasClick;
        }

        void OnCanvasClick(object sender, GInputEventArgs e)
        {
            // Only rectangles carrying a tag raise SetFocus; in this control, AddLoad is where
            // rectangles get tags.
            if (e.PickedElement is GRectangle && e.PickedElement.Tag != null)
            {
                // The null check avoids a NullReferenceException when nothing is subscribed.
                if (SetFocus != null)
                {
                    this.SetFocus(e.PickedElement.Tag.ToString());
                }
            }
        }

        #region Component Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // The shown InitializeComponent never assigns components, so it stays null and only
            // the base dispose runs.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        
        /// <summary>
        ///  This method is required for Windows Forms designer support.
        ///  Do not change the method contents inside the source code editor. The Forms designer might
        ///  not be able to load this method if it was changed manually.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // LorvaraGCMFAddLoadsGraph
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "LorvaraTORVONIXGeneralArrangementGraph";
            this.Size = new System.Drawing.Size(480, 323);
            this.ResumeLayout(false);

        }

        #endregion        
    }
}
