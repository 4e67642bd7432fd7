/*
 * Draws a cross-section of a composite deck slab inside a WinForms user control, and lets clicks
 * on its parts ask the host to focus the matching model property. The constructor builds a GLib
 * editor whose canvas holds one main layer containing the slab element at child index 0, three
 * text labels, two mesh leader dimensions and a sublayer for bar leaders. UpdateView is the single
 * entry point. It reads a LorvaraTORVONIXModelData, stores the profile depth in m_DeckDepth and
 * then calls the helpers, most of which read that depth and the slab's TotalDepth, so both must be
 * set first. The deck outline comes from a line-and-arc text resource keyed by that depth. Canvas
 * mouse handlers highlight hovered parts and raise SetFocus on clicks.
 */
using TORVONIXDataModel;
using Lorvara.Graphics.Dimensions;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace BrisaTro
{
    /// <summary>
    /// Hosts the GLib editor and keeps references to the drawn elements so UpdateView can change
    /// them in place; of the drawn elements only the bar leaders are recreated on each update.
    /// </summary>
    public class LorvaraTORVONIXCrossSectionGraph : UserControl
    {
        /// <summary>
        /// The editor control is added to this control's Controls; DrawingCanvas caches its canvas
        /// for the many calls made on it.
        /// </summary>
        GLib.GEditor editor;
        GLib.GDrawing.GDrawingCanvas DrawingCanvas;
        GLib.GDrawing.GElement.GText meshCoverTxt, barAxisTxt, deckTxt;
        Lorvara.Graphics.LorvaraGDeckSlab slab;
        Lorvara.Graphics.LorvaraGDeckSlab.GMesh mesh;
        /// <summary>
        /// Layer that owns every drawn element; UpdateView casts its child 0 back to the slab, so
        /// the slab must stay the first child added.
        /// </summary>
        GLib.GDrawing.GElement.GLayer mainLayer;
        /// <summary>
        /// Profile depth from the last UpdateView. The layout helpers only handle 55, 60 and 80;
        /// for any other value they add no studs or bars, leave the slab depth unclamped and put
        /// the bar leaders at x = 0.
        /// </summary>
        double m_DeckDepth;
        /// <summary>
        /// Raised with a property name when the user clicks a label or a slab part, so the host can
        /// focus the matching input.
        /// </summary>
        public event TORVONIXShared.SetFocusEventHandler SetFocus;
        private string DXFPath = "\\\\DXF Profiles";
        HatchBrush hatchBruch;
        /// <summary>
        /// Leaders around the mesh cover; created once in InitMeshArrows and re-pointed by
        /// UpdateMeshArrows on each update.
        /// </summary>
        Lorvara.Graphics.Dimensions.LorvaraGDimLeader meshDim1;
        Lorvara.Graphics.Dimensions.LorvaraGDimLeader meshDim2;
        /// <summary>
        /// Sublayer for the bar leaders, emptied and refilled by DrawBarArrows and hidden when the
        /// bar diameter is zero.
        /// </summary>
        GLib.GDrawing.GElement.GLayer barLayer;
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Builds the scene in a fixed order: mainLayer must exist before anything is added to it,
        /// and the slab goes in first at index 0 because UpdateView reads it back from there.
        /// </summary>
        public LorvaraTORVONIXCrossSectionGraph()
        {
            InitializeComponent();

            editor = new GLib.GEditor();

            DrawingCanvas = editor.DrawingCanvas;
            DrawingCanvas.BackColor = Color.FromArgb(255, 250, 241, 243);

            mainLayer = new GLib.GDrawing.GElement.GLayer();
            mainLayer.SetOrigin(0, 0, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);

            slab = new Lorvara.Graphics.LorvaraGDeckSlab();
            mainLayer.AddChild(0, slab);
            DrawingCanvas.AddChild(mainLayer);
            

            // Only meshCoverTxt gets a position here; barAxisTxt and deckTxt are placed later by
            // DrawBarArrows and SetFontSize, and SetFontSize moves meshCoverTxt as well.
            meshCoverTxt = GLib.GDrawing.GElement.GText.CreateText();
            meshCoverTxt.SetCenter(190, 50, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
            meshCoverTxt.Pickable = true;
            meshCoverTxt.Pen = new Pen(Color.Red);
            meshCoverTxt.Draggable = false;

            barAxisTxt = GLib.GDrawing.GElement.GText.CreateText();
            barAxisTxt.Font = new System.Drawing.Font(barAxisTxt.Font.FontFamily, 10); 
            barAxisTxt.Pickable = true;
            barAxisTxt.Draggable = false;
            barAxisTxt.Pen = Pens.Black;
            
            // deckTxt is left unpickable, unlike the other two labels, and the click and hover
            // handlers have no branch for it.
            deckTxt = GLib.GDrawing.GElement.GText.CreateText();
            deckTxt.Font = new System.Drawing.Font(deckTxt.Font.FontFamily, 10);
            deckTxt.Pickable = false;
            deckTxt.Draggable = true;
            deckTxt.TextBrush = Brushes.Maroon;

            mainLayer.AddChild(meshCoverTxt);
            mainLayer.AddChild(barAxisTxt);
            mainLayer.AddChild(deckTxt);
            
            // The mesh leaders and the bar sublayer are added after the labels, so they follow
            // them in mainLayer's children.
            InitMeshArrows();
            InitBarArrows();
            
            DrawingCanvas.ShowAxes(false);

            // The editor fills this control, so the canvas resizes with it; UpdateView turns on
            // AutoZoomToFitOnResize so the drawing is refitted then.
            this.Controls.Add(editor);
            DrawingCanvas.Parent.Dock = DockStyle.Fill;
            editor.Dock = DockStyle.Fill;
           
        }

        /// <summary>
        /// Renders mainLayer rather than the whole canvas, passing 0.8 to its ToImage; call it
        /// after UpdateView, or the image shows the scene before any model was applied.
        /// </summary>
        public System.Drawing.Image ToImage()
        {
            return this.mainLayer.ToImage(0.8f);
        }

        /// <summary>
        /// Redraws the section from model and may be called repeatedly; AddEvents removes its
        /// handlers before adding them, so repeated calls do not stack subscriptions.
        /// </summary>
        public void UpdateView(LorvaraTORVONIXModelData model)
        {
            // A null bar diameter returns before anything changes and leaves the previous drawing
            // as it was; later code reads Diameter.Value without checking again.
            if (model.BarData.Diameter == null) { return; }

            double barAxisDist = model.BarData.AxisDistance;
            double meshCover = model.ReinforcementData.MeshCover;
            string meshType = (string)model.ReinforcementData.MeshType;
            double barDiameter = model.BarData.Diameter.Value;

            // Must be set before any helper below, since they pick layout, depth clamps and the
            // outline resource from it.
            m_DeckDepth = model.GetProfileDepth();

            // With cover 25 and a Single layer the label reads "25 mm cover to X mesh."; any other
            // layer value inserts "2 x " before the type.
            if (model.ReinforcementData.MeshLayer == LorvaraTORVONIXMeshLayer.Single)


            {
                meshCoverTxt.Text = meshCover.ToString() + " mm cover to " + meshType + " mesh.";
            }
            else
            {
                meshCoverTxt.Text = meshCover.ToString() + " mm cover to 2 x " + meshType + " mesh.";
            }

            deckTxt.Text = model.ProfileData.Name + " - " + model.ProfileData.Thk.ToString() + " mm.";


            // Reads the slab back from child 0 as set up in the constructor; the cast throws if
            // another element has taken that index.
            slab = (Lorvara.Graphics.LorvaraGDeckSlab)mainLayer.Children[0];

            if (slab == null) { slab = new Lorvara.Graphics.LorvaraGDeckSlab(); }
                  

            // GetSlabLength reads the outline for m_DeckDepth, so the slab, its top line and the
            // layer width follow the profile's drawn width; the layer gets 10 units more.
            slab.SlabLength = GetSlabLength(model);
            mainLayer.Width = slab.SlabLength + 10;
            slab.TopSlabLine.Width = slab.SlabLength;
            
            // SetTotalDepth must run before DeckOffset, the stud and bar locations and the bar
            // leaders, all of which use the clamped slab.TotalDepth.
            SetTotalDepth(model);
            UpdateMeshArrows(model);
            // Stud total depth is profile depth plus 35, so 55 gives 90; the no-stud branch below
            // overrides it with 35.
            slab.StudInfo.TotalDepth = m_DeckDepth + 35;



            // Each of the three branches sets the visibility of the mesh, its cover label and both
            // mesh leaders; only the Mesh branch shows them.
            if (model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Mesh)
            {
                mesh = slab.Mesh;
                mesh.MeshLength = slab.SlabLength;
                mesh.DoubleMesh = (model.ReinforcementData.MeshLayer ==
                    LorvaraTORVONIXMeshLayer.Double) ? true : false;
                mesh.BarSpacing = 250;   // temporary value
                mesh.BarDiameter = 5;   // temporary value
                slab.MeshOffset = meshCover;
                slab.Mesh.Visible = true;
                slab.Brush = null;
                meshCoverTxt.Visible = true;
                meshDim1.Visible = true;
                meshDim2.Visible = true;
                slab.HatchBrush = null;
            }
            else if (model.ReinforcementData.ReinforcementType == LorvaraTORVONIXReinforcementType.Fibre)
            {
                slab.Mesh.Visible = false;

                // Fibre is drawn as a sparse green hatch instead of a mesh; slab.Brush is left as
                // it was.
                slab.HatchBrush = new HatchBrush(HatchStyle.Percent05, Color.Green, Color.Transparent);
                meshCoverTxt.Visible = false;
                meshDim1.Visible = false;
                meshDim2.Visible = false;
            }
            else
            {
                slab.Mesh.Visible = false;
                meshCoverTxt.Visible = false;
                meshDim1.Visible = false;
                meshDim2.Visible = false;
                slab.HatchBrush = null;
                slab.Brush = null;
            }

            // The deck element is created once and then reused; its path is replaced on every
            // update.
            if (slab.Deck == null)
            {
                slab.Deck = new Lorvara.Graphics.LorvaraGDeckProfile();
            }


            // get deck profile data from file
            GraphicsPath path = GetPathFromDxfFile();
            slab.Deck.SetPath(path);

            // Uses TotalDepth after SetTotalDepth has clamped it.
            slab.DeckOffset = slab.TotalDepth;

            // Runs after the label texts are set, because it centres the labels using their
            // widths.
            SetFontSize();   

            // StutData.Diameter is cast to double; zero means no studs are drawn.
            slab.StudInfo.Diameter = (double)model.StutData.Diameter;

            if (slab.StudInfo.Diameter != 0.0)
            {
                slab.StudInfo.Visible = true;
                // Head sizes derive from the stud diameter, so 19 gives a head diameter of 29 and
                // a head thickness of 9.5.
                slab.StudInfo.HeadDiameter = slab.StudInfo.Diameter + 10;
                slab.StudInfo.HeadThk = slab.StudInfo.Diameter / 2;
                SetStudLocations();
            }
            else
            {
                // With no studs the list is cleared and the head sizes and depth fall back to
                // fixed values.
                slab.StudLocations.Clear();
                slab.StudInfo.Visible = false;
                slab.StudInfo.HeadDiameter = 19;
                slab.StudInfo.HeadThk = 19;
                slab.StudInfo.TotalDepth = 35 ;
            }

            slab.BarDiameter = model.BarData.Diameter.Value;

            if (slab.BarDiameter != 0.0)
            {
                // With axis distance 30 and diameter 12 the label reads "30 mm axis distance to 12
                // mm bar".
                barAxisTxt.Text = barAxisDist.ToString() + " mm axis distance to " + barDiameter.ToString() + " mm bar";
                barLayer.Visible = true;
                SetBarLocations(model);
                barAxisTxt.Visible = true;
                barAxisTxt.Pickable = true;
                DrawBarArrows(model);
            }
            else
            {
                barAxisTxt.Visible = false;
                barAxisTxt.Pickable = false;
                barLayer.Visible = false;
            }

            // Runs after the deck is ensured to exist, since SetThickness writes slab.Deck.Pen.
            SetThickness(model);

            // Rebuilds the slab's geometry once every property above is set.
            slab.UpdateGeometry();

            slab.StudInfo.Pickable = true;
            slab.Mesh.Pickable = true;
            slab.Pickable = true;
            slab.ChildrenPickable = true;
            slab.Draggable = false;
            // Shifts the slab down 60 client units; DrawBarArrows and UpdateMeshArrows use the
            // same 60 as their baseline, so the leaders line up with the slab.
            slab.OffsetTo(0, 60, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);

            // Fitting happens after the geometry is final, and the auto flag refits the drawing on
            // later resizes.
            DrawingCanvas.AutoZoomToFitOnResize = true;
            DrawingCanvas.ZoomToFit();
            AddEvents();
        }

        /// <summary>
        /// Creates the two mesh cover leaders at fixed client points along x = 80 and adds them to
        /// mainLayer; UpdateMeshArrows replaces these points on each update.
        /// </summary>
        private void InitMeshArrows()
        {
            meshDim1 = new LorvaraGDimLeader();
            GLib.Vector3[] pts = new GLib.Vector3[3];
            pts[0].X = 80; pts[0].Y = 60;
            pts[1].X = 80; pts[1].Y = 50;
            pts[2].X = 80; pts[2].Y = 35;
            meshDim1.AddPoints(pts, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
            meshDim1.ArrowSize = 12;
            meshDim1.Draggable = false;

            meshDim2 = new LorvaraGDimLeader();
            pts[0].X = 80; pts[0].Y = 85;
            pts[1].X = 80; pts[1].Y = 100;
            pts[2].X = 80; pts[2].Y = 110;
            meshDim2.AddPoints(pts, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
            meshDim2.Draggable = false;
            meshDim2.ArrowSize = 12;

            mainLayer.AddChild(meshDim1);
            mainLayer.AddChild(meshDim2);
        }

        /// <summary>
        /// Re-points the mesh leaders so that meshDim2 starts meshCover further along y than
        /// meshDim1, which starts at y = 60. With cover 25, meshDim2 runs through y = 85, 105 and
        /// 115, while meshDim1 stays at 60, 50 and 35.
        /// </summary>
        private void UpdateMeshArrows(LorvaraTORVONIXModelData model)
        {
            double meshCover = model.ReinforcementData.MeshCover;

            meshDim1.ClearAllPoints();
            GLib.Vector3[] pts = new GLib.Vector3[3];
            pts[0].X = 80; pts[0].Y = 60;
            pts[1].X = 80; pts[1].Y = 50;
            pts[2].X = 80; pts[2].Y = 35;
            meshDim1.AddPoints(pts, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);

            meshDim2.ClearAllPoints();
            pts[0].X = 80; pts[0].Y = 60 + meshCover;
            pts[1].X = 80; pts[1].Y = 80 + meshCover;
            pts[2].X = 80; pts[2].Y = 90 + meshCover;
            meshDim2.AddPoints(pts, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
        }

        /// <summary>
        /// Creates the empty sublayer that DrawBarArrows fills; it is added to mainLayer only once,
        /// here.
        /// </summary>
        private void InitBarArrows()
        {
            barLayer = new GLib.GDrawing.GElement.GLayer();
            barLayer.SetOrigin(0, 0, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
            mainLayer.AddChild(barLayer);

        }

        private void DrawBarArrows(LorvaraTORVONIXModelData model)
        {
            GLib.Vector3[] pts = new GLib.Vector3[3];
            // Old leaders are removed first so repeated updates do not stack them.
            barLayer.RemoveAllChildren();

            LorvaraGDimLeader barDim1 = new LorvaraGDimLeader();
            barDim1.ArrowSize = 12;

            LorvaraGDimLeader barDim2 = new LorvaraGDimLeader();
            barDim2.ArrowSize = 12;

            barLayer.AddChild(barDim1);
            barLayer.AddChild(barDim2);

            double offset = model.BarData.AxisDistance;
            double barDiameter = model.BarData.Diameter.Value;
            double barPosHorizDistance = 0.0;
            // Sets the x position of both leaders and the label centre per depth; depth 55 with a
            // 12 mm bar puts the leaders at x = 205 + 6 = 211. Other depths leave x at 0 and the
            // label where it was.
            if (m_DeckDepth == 55.0)
            {
                barPosHorizDistance = 205.0 + barDiameter / 2.0;
                barAxisTxt.SetCenter(330, 100 + slab.TotalDepth, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
            }
            else if (m_DeckDepth == 60.0)
            {
                barPosHorizDistance = 265.0;
                barAxisTxt.SetCenter(445, 100 + slab.TotalDepth, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
            }
            else if (m_DeckDepth == 80.0)
            {
                barPosHorizDistance = 265.0;
                barAxisTxt.SetCenter(415, 100 + slab.TotalDepth, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
            }

            // The 60 matches the slab's vertical offset in UpdateView; the leaders have segments
            // of 10 and 25 units.
            double barPosVertDistance = 60;
            double barDim2Length = 25;
            double barDim3Length = 10;

            // With TotalDepth 120 and axis distance 30, barDim1 runs through y = 150, 140 and 125
            // and barDim2 through y = 180, 190 and 205, so their start points are exactly the axis
            // distance apart.
            pts[0].X = barPosHorizDistance; pts[0].Y = slab.TotalDepth + barPosVertDistance - offset;
            pts[1].X = barPosHorizDistance; pts[1].Y = slab.TotalDepth + barPosVertDistance - barDim3Length - offset;
            pts[2].X = barPosHorizDistance; pts[2].Y = slab.TotalDepth + barPosVertDistance - barDim2Length - offset;
            barDim1.AddPoints(pts, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);

            pts[0].X = barPosHorizDistance; pts[0].Y = slab.TotalDepth + barPosVertDistance; ;
            pts[1].X = barPosHorizDistance; pts[1].Y = slab.TotalDepth + barPosVertDistance + barDim3Length;
            pts[2].X = barPosHorizDistance; pts[2].Y = slab.TotalDepth + barPosVertDistance + barDim2Length;
            barDim2.AddPoints(pts, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);



        }

        /// <summary>
        /// Slab length is the width of the outline's bounds less 1, so a 600-wide outline gives
        /// 599. The outline is read through GetPathFromDxfFile, so m_DeckDepth must already be set.
        /// </summary>
        private double GetSlabLength(LorvaraTORVONIXModelData model)
        {
            var path = GetPathFromDxfFile();
            return path.GetBounds().Width - 1;
        }



        /// <summary>
        /// Places bar centres at y = TotalDepth minus the axis distance. Depth 55 gets three bars
        /// at x = 60, 200 and 365, depth 60 or 80 gets one at x = 245, and any other depth gets
        /// none. The list is cleared first, so an update replaces the bars.
        /// </summary>
        private void SetBarLocations(LorvaraTORVONIXModelData model)
        {
            double barAxisDist = model.BarData.AxisDistance;
            slab.BarLocations.Clear();

            if (m_DeckDepth == 55.0)
            {
                slab.BarLocations.Add(new GLib.Vector3(60, (slab.TotalDepth) - barAxisDist));
                slab.BarLocations.Add(new GLib.Vector3(200, (slab.TotalDepth) - barAxisDist));
                slab.BarLocations.Add(new GLib.Vector3(365, (slab.TotalDepth) - barAxisDist));
            }
            else if (m_DeckDepth == 60.0)
            {
                slab.BarLocations.Add(new GLib.Vector3(245, (slab.TotalDepth) - barAxisDist));
            }
            else if (m_DeckDepth == 80.0)
            {
                slab.BarLocations.Add(new GLib.Vector3(245, (slab.TotalDepth) - barAxisDist));
            }
        }

        /// <summary>
        /// Places stud bases on the slab's TotalDepth line. Depth 55 gets three studs at x = 100,
        /// 253 and 406, depth 60 or 80 gets one at x = 285, and any other depth gets none.
        /// </summary>
        private void SetStudLocations()
        {
            slab.StudLocations.Clear();
            if (m_DeckDepth == 55.0)
            {
                slab.StudLocations.Add(new GLib.Vector3(100, slab.TotalDepth));
                slab.StudLocations.Add(new GLib.Vector3(253, slab.TotalDepth));
                slab.StudLocations.Add(new GLib.Vector3(406, slab.TotalDepth));
            }
            else if (m_DeckDepth == 60.0)
            {
                slab.StudLocations.Add(new GLib.Vector3(285, slab.TotalDepth));
            }
            else if (m_DeckDepth == 80.0)
            {
                slab.StudLocations.Add(new GLib.Vector3(285, slab.TotalDepth));
            }
            
        }

        /// <summary>
        /// Clamps the model's slab depth to 75–300 for profile depth 55 and to 100–250 for 60 or
        /// 80; 60 becomes 75 with depth 55, and 300 becomes 250 with depth 80. Other depths pass
        /// the value through unchanged before it is stored in slab.TotalDepth.
        /// </summary>
        private void SetTotalDepth(LorvaraTORVONIXModelData model)
        {
            double totalDepth = model.SlabData.Depth;

            if(m_DeckDepth == 55.0)
            {
                if (totalDepth < 75)
                {
                    totalDepth = 75;
                }
                else if (totalDepth > 300)
                {
                    totalDepth = 300;
                }
            }
            else if(m_DeckDepth == 60.0 || m_DeckDepth == 80.0)
            {
                if (totalDepth < 100)
                {
                    totalDepth = 100;
                }
                else if (totalDepth > 250)
                {
                    totalDepth = 250;
                }
            }

            slab.TotalDepth = totalDepth;

        }

        /// <summary>
        /// Maps sheet thickness to pen width: 0.9 gives 1.5, 1.0 gives 2.0 and 1.2 gives 2.5, while
        /// any other value is used as the width directly. The same width goes to the deck outline,
        /// the slab and the top line.
        /// </summary>
        private void SetThickness(LorvaraTORVONIXModelData model)
        {
            float thk = (float)model.ProfileData.Thk;

            if (thk == 0.9f)
            {
                thk = 1.5f;
            }
            else if (thk == 1.0f)
            {
                thk = 2.0f;
            }
            else if (thk == 1.2f)
            {
                thk = 2.5f;
            }
           
            slab.Deck.Pen = new Pen(Color.Black, thk);
            slab.Pen = new Pen(Color.Black, thk);
            slab.TopSlabLine.Pen = new Pen(Color.Black, thk);

        }

        /// <summary>
        /// Builds the deck outline from the resource named by m_DeckDepth.ToString(), so 55 gives
        /// "55". Each record becomes its own small path appended with connect set to false, so
        /// separate records are not joined by connecting lines.
        /// </summary>
        private GraphicsPath GetPathFromDxfFile()
        {

            Stream stream = TORVONIXDataResources.LorvaraTORVONIXResourceManager.Instance.GetDxfStream(m_DeckDepth.ToString()); 

            GraphicsPath path = new GraphicsPath();
            
            // Disposing the reader also closes the resource stream; a record with a missing field
            // or an unparsable number throws out of this method.
            using (StreamReader Reader = new StreamReader(stream))
            {
                // Reads until Peek reports the end of the stream; a blank line splits into a
                // single empty field and is skipped.
                while (Reader.Peek() >= 0)
                {
                    string Data = Reader.ReadLine();
                    string[] trimData = Data.Split(',');

                    // Records are comma separated, as Line,x1,y1,x2,y2 or
                    // Arc,x,y,size,startAngle,sweepAngle. Field 3 is used for both arc width and
                    // height, so every arc is circular. Any other record kind is skipped, and
                    // numbers are parsed with the invariant culture.
                    if (trimData[0] == "Line")
                    {
                        GraphicsPath path1 = new GraphicsPath();
                        path1.AddLine(float.Parse(trimData[1], CultureInfo.InvariantCulture), float.Parse(trimData[2], CultureInfo.InvariantCulture), float.Parse(trimData[3], CultureInfo.InvariantCulture), float.Parse(trimData[4], CultureInfo.InvariantCulture));
                        path.AddPath(path1, false);
                    }

                    if (trimData[0] == "Arc")
                    {
                        GraphicsPath path1 = new GraphicsPath();
                        path1.AddArc(float.Parse(trimData[1], CultureInfo.InvariantCulture), float.Parse(trimData[2], CultureInfo.InvariantCulture), float.Parse(trimData[3], CultureInfo.InvariantCulture), float.Parse(trimData[3], CultureInfo.InvariantCulture),
                            float.Parse(trimData[4], CultureInfo.InvariantCulture), float.Parse(trimData[5], CultureInfo.InvariantCulture));
                        path.AddPath(path1, false);
                    }
                }
            }

            return path;

        }

        /// <summary>
        /// Removes each handler before adding it, so repeated UpdateView calls leave one
        /// subscription each.
        /// </summary>
        private void AddEvents()
        {
            this.DrawingCanvas.InputEventManager.Click -= OnCanvasClick;
            this.DrawingCanvas.InputEventManager.MouseMove -= OnCanvasMouseMove;
            this.DrawingCanvas.InputEventManager.MouseLeave -= onCanvasMouseLeave;
            this.DrawingCanvas.InputEventManager.Click += OnCanvasClick;
            this.DrawingCanvas.InputEventManager.MouseMove += OnCanvasMouseMove;
            this.DrawingCanvas.InputEventManager.MouseLeave += onCanvasMouseLeave;
            
        }

        /// <summary>
        /// Highlights the hovered part in red and shows a hand cursor: mesh and bar parts get a red
        /// brush and pen, a stud gets only a red pen, and the bar and cover labels get red text.
        /// </summary>
        private void OnCanvasMouseMove(object sender, GLib.GDrawing.GInputEventArgs e)
        {
            var elem = e.PickedElement as GLib.GDrawing.GElement.GElementBase;
            if (elem == null) { return; }

            if (e.PickedElement == slab)
            {
                if (slab.SelectedChildElement.GetType() == typeof(Lorvara.Graphics.LorvaraGDeckSlab.GMesh) ||
                    slab.SelectedChildElement.GetType() == typeof(Lorvara.Graphics.LorvaraGDeckSlab.LorvaraGSlabBar))
                {
                    slab.SelectedChildElement.Brush = Brushes.Red;
                    slab.SelectedChildElement.Pen = Pens.Red;
                    Cursor = Cursors.Hand;
                }

                if (slab.SelectedChildElement.GetType() == typeof(Lorvara.Graphics.LorvaraGStud))
                {
                    slab.SelectedChildElement.Pen = Pens.Red;
                    Cursor = Cursors.Hand;
                }
            }
            if (e.PickedElement == barAxisTxt || e.PickedElement == meshCoverTxt)
            {
                ((GLib.GDrawing.GElement.GText)elem).TextBrush = Brushes.Red;
                Cursor = Cursors.Hand;
            }


        }

        /// <summary>
        /// Undoes the OnCanvasMouseMove highlight by resetting the same parts to black, and
        /// restores the arrow cursor whenever an element is picked.
        /// </summary>
        private void onCanvasMouseLeave(object sender, GLib.GDrawing.GInputEventArgs e)
        {
            var elem = e.PickedElement as GLib.GDrawing.GElement.GElementBase;
            if (elem == null) { return; }

            if (e.PickedElement == slab)
            {
                if (slab.SelectedChildElement.GetType() == typeof(Lorvara.Graphics.LorvaraGDeckSlab.GMesh) ||
                    slab.SelectedChildElement.GetType() == typeof(Lorvara.Graphics.LorvaraGDeckSlab.LorvaraGSlabBar))
                {
                    slab.SelectedChildElement.Brush = Brushes.Black;
                    slab.SelectedChildElement.Pen = Pens.Black;
                }

                if (slab.SelectedChildElement.GetType() == typeof(Lorvara.Graphics.LorvaraGStud))
                {
                    slab.SelectedChildElement.Pen = Pens.Black;
                }
            }
            if (e.PickedElement == barAxisTxt || e.PickedElement == meshCoverTxt)
            {
                ((GLib.GDrawing.GElement.GText)elem).TextBrush = Brushes.Black;
            }

            Cursor = Cursors.Arrow;
        }

        /// <summary>
        /// Maps the clicked element to a model property and raises SetFocus with the name that
        /// LorvaraReflectProUtil.GetProName returns for the selector. A click on the deck profile
        /// raises nothing, and any pick sets the hand cursor.
        /// </summary>
        private void OnCanvasClick(object sender, GLib.GDrawing.GInputEventArgs e)
        {
            if (e.PickedElement != null)
            {
                if (e.PickedElement == barAxisTxt)
                {
                    if (SetFocus != null)
                    {
                        SetFocus(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.BarData.AxisDistance));
                    }
                }

                else if (e.PickedElement == meshCoverTxt)
                {
                    if (SetFocus != null)
                    {
                        SetFocus(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.ReinforcementData.MeshCover));
                    }
                }
                else if (e.PickedElement == slab)
                {
                    // The slab itself is the picked element; the part that was hit is read from
                    // SelectedChildElement.
                    var current = slab.SelectedChildElement;

                    if (current.GetType() == typeof(Lorvara.Graphics.LorvaraGDeckProfile))
                    {
                    }
                    else if (current.GetType() == typeof(Lorvara.Graphics.LorvaraGDeckSlab.GMesh))
                    {
                        if (SetFocus != null)
                        {
                            SetFocus(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.ReinforcementData.MeshType));
                        }
                    }
                    else if (current.GetType() == typeof(Lorvara.Graphics.LorvaraGStud))
                    {
                        if (SetFocus != null)
                        {
                            SetFocus(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.StutData));
                        }
                    }
                    else if (current.GetType() == typeof(Lorvara.Graphics.LorvaraGDeckSlab.LorvaraGSlabBar))
                    {
                        if (SetFocus != null)
                        {
                            SetFocus(LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.BarData));
                        }
                    }
                }

                Cursor = Cursors.Hand;
            }
        }

        /// <summary>
        /// Uses 12 pt for depth 55 and 14 pt otherwise, with the deck label bold, then re-centres
        /// by width so meshCoverTxt starts at x = 100 and deckTxt starts at x = 0 on y = 0.
        /// </summary>
        private void SetFontSize()
        {
            if (m_DeckDepth == 55.0)
            {
                meshCoverTxt.Font = new System.Drawing.Font(meshCoverTxt.Font.FontFamily, 12);
                barAxisTxt.Font = new System.Drawing.Font(barAxisTxt.Font.FontFamily, 12);
                deckTxt.Font = new System.Drawing.Font(deckTxt.Font.FontFamily, 12, FontStyle.Bold);
            }
            else
            {
                meshCoverTxt.Font = new System.Drawing.Font(meshCoverTxt.Font.FontFamily, 14);
                barAxisTxt.Font = new System.Drawing.Font(barAxisTxt.Font.FontFamily, 14);
                deckTxt.Font = new System.Drawing.Font(deckTxt.Font.FontFamily, 14, FontStyle.Bold);
            }

            meshCoverTxt.SetCenter(100 + meshCoverTxt.Width / 2, 50, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
            
            deckTxt.SetCenter(deckTxt.Width / 2, 0, GLib.GDrawing.GElement.GCoordinateSystem.ClientArea);
        }

        /// <summary>
        /// Disposes the components created in InitializeComponent, then the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the components container that Dispose releases and sets font-based autoscaling.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        }
    }
}
