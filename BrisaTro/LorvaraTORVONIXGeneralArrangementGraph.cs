/*
 * Draws a schematic elevation of a slab over its supports and props on a WinForms user control,
 * and reports clicks on the dimension labels. UpdateView stores the model and clears the single
 * drawing layer. Depending on the design code, it then calls ShowBSGraph or ShowECGraph, which
 * read the span type, continuity and propping choice from the stored model. Those methods lay out
 * the slab, flanged support sections, props and linear dimensions at fixed drawing coordinates.
 * The dimension objects are kept in fields so that the mouse handlers wired by AddEvents can
 * highlight them and, on a click, raise SetFocus with the model property each one shows. The Show
 * methods read the model that UpdateView stores, so UpdateView has to run first.
 */
using System;
using System.Windows.Forms;

using Lorvara.Graphics;
using Lorvara.Graphics.Dimensions;
using GLib;
using GLib.GDrawing;
using GLib.GDrawing.GElement;
using TORVONIXDataModel;
using System.Drawing;
using TORVONIXShared;
using TORVONIXShared.DataStructure;

namespace BrisaTro
{
    public partial class LorvaraTORVONIXGeneralArrangementGraph : UserControl
    {
        /// <summary>
        /// Builds the editor, takes its canvas and places one layer on it. Every later drawing call
        /// adds to or clears only this layer, so it must exist before UpdateView runs.
        /// </summary>
        public LorvaraTORVONIXGeneralArrangementGraph()
        {
            InitializeComponent();

            editor = new GEditor();
            // DrawingCanvas is the editor's own canvas, so whatever is added to it is what the
            // editor shows.
            DrawingCanvas = editor.DrawingCanvas;
            DrawingCanvas.BackColor = Color.FromArgb(0xFF, 0xFA, 0xF1, 0xF3);

            // All drawing goes into this single layer, whose origin is set to world (0,0).
            mainLayer = new GLayer();
            mainLayer.SetOrigin(0, 0, GCoordinateSystem.World);
            DrawingCanvas.AddChild(mainLayer);

            // The editor and the canvas's parent are both docked to fill, so the drawing area
            // follows the control's size.
            Controls.Add(editor);
            DrawingCanvas.Parent.Dock = DockStyle.Fill;
            editor.Dock = DockStyle.Fill;


        }

        /// <summary>
        /// Renders the current contents of mainLayer at the given scale. This is whatever the last
        /// UpdateView drew, or an empty layer before the first call.
        /// </summary>
        public Image ToImage(float scale)
        {
            return mainLayer.ToImage(scale);
        }

        /// <summary>
        /// Shorthand for rendering at scale 1.
        /// </summary>
        public Image ToImage()
        {
            return ToImage(1f);
        }

        /// <summary>
        /// Rebuilds the drawing first and scales it afterwards, so the scale applies to the
        /// elements just created rather than to those RemoveAllChildren discards.
        /// </summary>
        public void UpdateView(LorvaraTORVONIXModelData model, float scale)
        {
            UpdateView(model);
            mainLayer.ScaleBy(scale);
        }

        /// <summary>
        /// Entry point for redrawing. The model is stored before anything else because both Show
        /// methods and OnCanvasClick read it from m_Model.
        /// </summary>
        public void UpdateView(LorvaraTORVONIXModelData model)
        {
            m_Model = model;
            // Clearing the layer stops a second call from stacking a new drawing over the old one.
            // The dimension fields are not cleared here; the Show methods assign them.
            mainLayer.RemoveAllChildren();

            // Fixed width, the same 480 as the control's designed size.
            mainLayer.Width = 480;

            // Only BS5950 takes the BS layout; every other design code value goes to ShowECGraph.
            if (model.DesignCode == LorvaraTORVONIXDesignCode.BS5950)
            {
                ShowBSGraph();
            }
            else
            {
                ShowECGraph();
            }

        }

        #region Public Method

        /// <summary>
        /// Draws the EC layout. The slab outline depends on span type and continuity, the supports
        /// and props on span type, and the number of props per span on DeckProppingNumber. All X
        /// positions start at xOffset + topflangwidth / 2 = 40, the centre of the first support,
        /// and the slab always covers 400 drawing units whatever the real lengths are.
        /// </summary>
        public void ShowECGraph()
        {
            // Drawn flange width of each support. Half of it (15) is the offset from a support's
            // left edge to its centre, which is where the slab and the dimensions begin.
            float topflangwidth = 30;
            int spantype = m_Model.SpanData.SpanType.PrisaviaValue;
            int continuity = m_Model.SlabData.Continuity.PrisaviaValue;
            int DeckOption = m_Model.SpanData.DeckProppingNumber.PrisaviaValue;
            // Drawn width of each prop, also used as the width that the prop dimension measures.
            float propwidth = 15;
            // Drawn span lengths. For any span type other than 1, 2 or 3 they stay 0, which places
            // every extra support and prop at the first support.
            float span1 = 0, span2 = 0, span3 = 0;

            // Also the distance the slab outline runs past an end support in the continuous modes
            // before ending in a break mark.
            int sspt = 40;//supporting width for propping
            int basewidth = 400;//slab base width

            // A single span takes all 400 units.
            if (spantype == 1)
            {
                span1 = 400;
            }
            else if (spantype == 2)
            {
                // Two spans share the 400 units in proportion to their real lengths: span1 = 400 /
                // (1 + L2/L1) = 400·L1/(L1+L2). For L1 = 6 and L2 = 4 this gives 400 / 1.667 =
                // 240, and span2 = 160.
                float temp = (float)m_Model.SpanData.SpanLength1;
                float temp2 = (float)m_Model.SpanData.SpanLength2;
                // A zero length is replaced by a tiny value so the division is never by zero. With
                // L1 = 0 the first span shrinks to almost nothing; with both zero the ratio is 1
                // and the spans split 200/200.
                if (temp == 0)
                    temp = 0.000001f;
                if (temp2 == 0)
                    temp2 = 0.000001f;
                temp = 400 / (1 + temp2 / temp);
                temp2 = 400 - temp;
                span1 = temp;
                span2 = temp2;
            }
            else if (spantype == 3)
            {
                // Three spans are drawn equal, 133.33 units each, whatever their real lengths.
                span1 = 400f / 3;
                span2 = 400f / 3;
                span3 = 400f / 3;
            }

            // mode records which outline was built (1 to 7, or 0 when no combination matched). It
            // later decides how many span dimensions are drawn.
            int mode = 0;
            // p stays null unless a span-type/continuity pair below matches. A null p skips the
            // slab, the centre line and the support marks.
            PointF[] p = null;

            // cline is a thin line inside the slab at y 70. pline1 and pline2 are thick short
            // verticals from the slab underside (75) up to that line, marking supports. The
            // verticals start hidden and reach the layer only if a mode makes them visible.
            GLine cline = GLine.CreateLine();
            GLine pline1 = GLine.CreateLine();
            GLine pline2 = GLine.CreateLine();

            cline.Draggable = false;
            cline.Pickable = false;
            cline.Visible = true;
            cline.Pen = new Pen(Color.Black, 0.1f);

            pline1.Draggable = false;
            pline1.Pickable = false;
            pline1.Visible = false;
            pline1.Pen = new Pen(Color.Black, 4);

            pline2.Draggable = false;
            pline2.Pickable = false;
            pline2.Visible = false;
            pline2.Pen = new Pen(Color.Black, 4);

            if (spantype == 1 && continuity == 0)
            {
                // The slab band runs from y 55 to 75 (20 units deep) and from x 40 to 440, as a
                // closed five-point rectangle that ends where it started.
                mode = 1;
                //single span single propping
                Array.Resize<PointF>(ref p, 5);
                p[0].X = xOffset + topflangwidth / 2;
                p[0].Y = 55;
                p[1].X = xOffset + topflangwidth / 2 + basewidth;
                p[1].Y = 55;
                p[2].X = xOffset + topflangwidth / 2 + basewidth;
                p[2].Y = 75;
                p[3].X = xOffset + topflangwidth / 2;
                p[3].Y = 75;
                p[4].X = xOffset + topflangwidth / 2;
                p[4].Y = 55;

                cline.SetStartPoint(xOffset + topflangwidth / 2, 70, GCoordinateSystem.World);
                cline.SetEndPoint(xOffset + topflangwidth / 2 + basewidth, 70, GCoordinateSystem.World);
            }
            else if (spantype == 1 && continuity == 1)
            {
                // The outline runs sspt = 40 past the right support to x 480 and ends in a zigzag
                // break through (485,65), (475,70) and (480,75). pline1 marks the right support at
                // x 440.
                mode = 2;
                //single span cantilever
                Array.Resize<PointF>(ref p, 7);
                p[0].X = xOffset + topflangwidth / 2;
                p[0].Y = 55;
                p[1].X = xOffset + topflangwidth / 2 + basewidth + sspt;
                p[1].Y = 55;
                p[2].X = xOffset + topflangwidth / 2 + basewidth + sspt + 5;
                p[2].Y = 65;
                p[3].X = xOffset + topflangwidth / 2 + basewidth + sspt - 5;
                p[3].Y = 70;
                p[4].X = xOffset + topflangwidth / 2 + basewidth + sspt;
                p[4].Y = 75;
                p[5].X = xOffset + topflangwidth / 2;
                p[5].Y = 75;
                p[6].X = xOffset + topflangwidth / 2;
                p[6].Y = 55;

                cline.SetStartPoint(xOffset + topflangwidth / 2, 70, GCoordinateSystem.World);
                cline.SetEndPoint(xOffset + topflangwidth / 2 + basewidth + sspt - 5, 70, GCoordinateSystem.World);

                pline1.SetStartPoint(xOffset + topflangwidth / 2 + basewidth, 75, GCoordinateSystem.World);
                pline1.SetEndPoint(xOffset + topflangwidth / 2 + basewidth, 70, GCoordinateSystem.World);
                pline1.Visible = true;
            }
            else if (spantype == 1 && continuity == 2)
            {
                // The outline runs past both supports, from x 0 to 480, with a break mark at each
                // end. The supports at x 40 and 440 each get a vertical mark, and the centre line
                // stops 5 units inside the breaks, at 5 and 475.
                mode = 3;
                Array.Resize<PointF>(ref p, 9);
                p[0].X = xOffset + topflangwidth / 2 - sspt;
                p[0].Y = 55;
                p[1].X = xOffset + topflangwidth / 2 + basewidth + sspt;
                p[1].Y = 55;
                p[2].X = xOffset + topflangwidth / 2 + basewidth + sspt + 5;
                p[2].Y = 65;
                p[3].X = xOffset + topflangwidth / 2 + basewidth + sspt - 5;
                p[3].Y = 70;
                p[4].X = xOffset + topflangwidth / 2 + basewidth + sspt;
                p[4].Y = 75;
                p[5].X = xOffset + topflangwidth / 2 - sspt;
                p[5].Y = 75;
                p[6].X = xOffset + topflangwidth / 2 - sspt + 5;
                p[6].Y = 70;
                p[7].X = xOffset + topflangwidth / 2 - sspt - 5;
                p[7].Y = 65;
                p[8].X = xOffset + topflangwidth / 2 - sspt;
                p[8].Y = 55;

                cline.SetStartPoint(xOffset + topflangwidth / 2 - sspt + 5, 70, GCoordinateSystem.World);
                cline.SetEndPoint(xOffset + topflangwidth / 2 + basewidth + sspt - 5, 70, GCoordinateSystem.World);

                pline1.SetStartPoint(xOffset + topflangwidth / 2, 75, GCoordinateSystem.World);
                pline1.SetEndPoint(xOffset + topflangwidth / 2, 70, GCoordinateSystem.World);
                pline1.Visible = true;

                pline2.SetStartPoint(xOffset + topflangwidth / 2 + basewidth, 75, GCoordinateSystem.World);
                pline2.SetEndPoint(xOffset + topflangwidth / 2 + basewidth, 70, GCoordinateSystem.World);
                pline2.Visible = true;

            }
            else if (spantype == 2 && continuity == 1)//two span cantilever
            {
                // Same plain rectangle as mode 1; the extra supports come from the section blocks
                // further down, which depend on the span type.
                mode = 4;
                Array.Resize<PointF>(ref p, 5);
                p[0].X = xOffset + topflangwidth / 2;
                p[0].Y = 55;
                p[1].X = xOffset + topflangwidth / 2 + basewidth;
                p[1].Y = 55;
                p[2].X = xOffset + topflangwidth / 2 + basewidth;
                p[2].Y = 75;
                p[3].X = xOffset + topflangwidth / 2;
                p[3].Y = 75;
                p[4].X = xOffset + topflangwidth / 2;
                p[4].Y = 55;

                cline.SetStartPoint(xOffset + topflangwidth / 2, 70, GCoordinateSystem.World);
                cline.SetEndPoint(xOffset + topflangwidth / 2 + basewidth, 70, GCoordinateSystem.World);

            }
            else if (spantype == 2 && continuity == 2)//two span propping
            {
                // Same outline and marks as mode 3, with the vertical marks at x 40 and 440.
                mode = 5;
                Array.Resize<PointF>(ref p, 9);
                p[0].X = xOffset + topflangwidth / 2 - sspt;
                p[0].Y = 55;
                p[1].X = xOffset + topflangwidth / 2 + basewidth + sspt;
                p[1].Y = 55;
                p[2].X = xOffset + topflangwidth / 2 + basewidth + sspt + 5;
                p[2].Y = 65;
                p[3].X = xOffset + topflangwidth / 2 + basewidth + sspt - 5;
                p[3].Y = 70;
                p[4].X = xOffset + topflangwidth / 2 + basewidth + sspt;
                p[4].Y = 75;
                p[5].X = xOffset + topflangwidth / 2 - sspt;
                p[5].Y = 75;
                p[6].X = xOffset + topflangwidth / 2 - sspt + 5;
                p[6].Y = 70;
                p[7].X = xOffset + topflangwidth / 2 - sspt - 5;
                p[7].Y = 65;
                p[8].X = xOffset + topflangwidth / 2 - sspt;
                p[8].Y = 55;

                cline.SetStartPoint(xOffset + topflangwidth / 2 - sspt + 5, 70, GCoordinateSystem.World);
                cline.SetEndPoint(xOffset + topflangwidth / 2 + basewidth + sspt - 5, 70, GCoordinateSystem.World);

                pline1.SetStartPoint(xOffset + topflangwidth / 2, 75, GCoordinateSystem.World);
                pline1.SetEndPoint(xOffset + topflangwidth / 2, 70, GCoordinateSystem.World);
                pline1.Visible = true;

                pline2.SetStartPoint(xOffset + topflangwidth / 2 + basewidth, 75, GCoordinateSystem.World);
                pline2.SetEndPoint(xOffset + topflangwidth / 2 + basewidth, 70, GCoordinateSystem.World);
                pline2.Visible = true;
            }
            else if (spantype == 3 && continuity == 1)
            {
                // Same rectangle as mode 1, used for three spans.
                mode = 6;
                Array.Resize<PointF>(ref p, 5);
                p[0].X = xOffset + topflangwidth / 2;
                p[0].Y = 55;
                p[1].X = xOffset + topflangwidth / 2 + basewidth;
                p[1].Y = 55;
                p[2].X = xOffset + topflangwidth / 2 + basewidth;
                p[2].Y = 75;
                p[3].X = xOffset + topflangwidth / 2;
                p[3].Y = 75;
                p[4].X = xOffset + topflangwidth / 2;
                p[4].Y = 55;

                cline.SetStartPoint(xOffset + topflangwidth / 2, 70, GCoordinateSystem.World);
                cline.SetEndPoint(xOffset + topflangwidth / 2 + basewidth, 70, GCoordinateSystem.World);
            }
            else if (spantype == 3 && continuity == 2)
            {
                // Same outline and marks as mode 3, used for three spans.
                mode = 7;
                Array.Resize<PointF>(ref p, 9);
                p[0].X = xOffset + topflangwidth / 2 - sspt;
                p[0].Y = 55;
                p[1].X = xOffset + topflangwidth / 2 + basewidth + sspt;
                p[1].Y = 55;
                p[2].X = xOffset + topflangwidth / 2 + basewidth + sspt + 5;
                p[2].Y = 65;
                p[3].X = xOffset + topflangwidth / 2 + basewidth + sspt - 5;
                p[3].Y = 70;
                p[4].X = xOffset + topflangwidth / 2 + basewidth + sspt;
                p[4].Y = 75;
                p[5].X = xOffset + topflangwidth / 2 - sspt;
                p[5].Y = 75;
                p[6].X = xOffset + topflangwidth / 2 - sspt + 5;
                p[6].Y = 70;
                p[7].X = xOffset + topflangwidth / 2 - sspt - 5;
                p[7].Y = 65;
                p[8].X = xOffset + topflangwidth / 2 - sspt;
                p[8].Y = 55;

                cline.SetStartPoint(xOffset + topflangwidth / 2 - sspt + 5, 70, GCoordinateSystem.World);
                cline.SetEndPoint(xOffset + topflangwidth / 2 + basewidth + sspt - 5, 70, GCoordinateSystem.World);

                pline1.SetStartPoint(xOffset + topflangwidth / 2, 75, GCoordinateSystem.World);
                pline1.SetEndPoint(xOffset + topflangwidth / 2, 70, GCoordinateSystem.World);
                pline1.Visible = true;

                pline2.SetStartPoint(xOffset + topflangwidth / 2 + basewidth, 75, GCoordinateSystem.World);
                pline2.SetEndPoint(xOffset + topflangwidth / 2 + basewidth, 70, GCoordinateSystem.World);
                pline2.Visible = true;
            }

            if (p != null)
            {
                // The slab is filled with the translucent slab colour and is neither draggable nor
                // pickable, so the hover and click handlers only meet elements left pickable.
                GPolyline poly = GPolyline.CreatePolyline();
                poly.Pen = new Pen(Color.Black, 0.1f);
                mainLayer.AddChild(poly);
                poly.AddPoints(p, 0, GCoordinateSystem.Presentation);
                poly.Brush = m_slabColor;
                poly.Closed = true;
                poly.Draggable = false;
                poly.Pickable = false;

                // cline goes in with the slab; pline1 and pline2 are added only when their mode
                // made them visible.
                mainLayer.AddChild(cline);
                if (pline1.Visible)
                    mainLayer.AddChild(pline1);
                if (pline2.Visible)
                    mainLayer.AddChild(pline2);
            }

            // Modes 0 to 3 (a single span, or no outline matched) get one dimension over the whole
            // 400 units, labelled SpanLength1 in metres.
            if (mode < 4)
            {
                //dim1
                side1Dim = new LorvaraGDimLinear();
                mainLayer.AddChild(side1Dim);
                side1Dim.Angle = 0;
                // The dimension sits above the slab: the definition point at y 25 and the first
                // extension point at y 45, just above the slab top at 55. Across the three
                // branches only the X of side1Dim's second extension point changes.
                side1Dim.SetDefinitionPoint(new Vector3(xOffset + topflangwidth / 2, 25), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint1(new Vector3(xOffset + topflangwidth / 2, 45), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint2(new Vector3(basewidth + xOffset + topflangwidth / 2, 0), GCoordinateSystem.World);
                side1Dim.DimText = m_Model.SpanData.SpanLength1.ToString() + " m";
                // Update(true) runs after the points and text are set, so the dimension is built
                // from its final values.
                side1Dim.Update(true);
                side1Dim.Draggable = false;
            }
            else if (mode > 3 && mode < 6)
            {
                //dim1

                side1Dim = new LorvaraGDimLinear();
                // Two-span modes split the run at span1: the first dimension runs from 40 to 40 +
                // span1.
                mainLayer.AddChild(side1Dim);
                side1Dim.Angle = 0;
                side1Dim.SetDefinitionPoint(new Vector3(xOffset + topflangwidth / 2, 25), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint1(new Vector3(xOffset + topflangwidth / 2, 45), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint2(new Vector3(span1 + xOffset + topflangwidth / 2, 0), GCoordinateSystem.World);
                side1Dim.DimText = m_Model.SpanData.SpanLength1.ToString() + " m";
                side1Dim.Update(true);
                side1Dim.Draggable = false;


                //dim2
                side2Dim = new LorvaraGDimLinear();
                mainLayer.AddChild(side2Dim);
                side2Dim.Angle = 0;
                // The second dimension starts where the first ends (40 + span1) and runs to 440.
                // With the 6 m / 4 m example that is 280 to 440.
                side2Dim.SetDefinitionPoint(new Vector3(xOffset + topflangwidth / 2 + span1, 25), GCoordinateSystem.World);
                side2Dim.SetExtensionPoint1(new Vector3(xOffset + topflangwidth / 2 + span1, 45), GCoordinateSystem.World);
                side2Dim.SetExtensionPoint2(new Vector3(basewidth + xOffset + topflangwidth / 2, 0), GCoordinateSystem.World);
                if (spantype == 2)
                {
                    side2Dim.DimText = m_Model.SpanData.SpanLength2.ToString() + " m";
                }
                else
                {
                    side2Dim.DimText = m_Model.SpanData.SpanLength1.ToString() + " m";
                }
                side2Dim.Update(true);
                side2Dim.Draggable = false;



            }
            else if (mode > 5 && mode < 8)
            {
                //dim1

                side1Dim = new LorvaraGDimLinear();
                // Three-span modes measure thirds: 40 to 173.3, 173.3 to 306.7, and 306.7 to 440.
                // All three are labelled SpanLength1 because the spans are drawn equal.
                mainLayer.AddChild(side1Dim);
                side1Dim.Angle = 0;
                side1Dim.SetDefinitionPoint(new Vector3(xOffset + topflangwidth / 2, 25), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint1(new Vector3(xOffset + topflangwidth / 2, 45), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint2(new Vector3(basewidth / 3.0 + xOffset + topflangwidth / 2, 0), GCoordinateSystem.World);
                side1Dim.DimText = m_Model.SpanData.SpanLength1.ToString() + " m";
                side1Dim.Update(true);
                side1Dim.Draggable = false;

                //dim2
                side2Dim = new LorvaraGDimLinear();
                mainLayer.AddChild(side2Dim);
                side2Dim.Angle = 0;
                side2Dim.SetDefinitionPoint(new Vector3(xOffset + topflangwidth / 2 + span1, 25), GCoordinateSystem.World);
                side2Dim.SetExtensionPoint1(new Vector3(xOffset + topflangwidth / 2 + span1, 45), GCoordinateSystem.World);
                side2Dim.SetExtensionPoint2(new Vector3(span1 + span2 + xOffset + topflangwidth / 2, 0), GCoordinateSystem.World);
                side2Dim.DimText = m_Model.SpanData.SpanLength1.ToString() + " m";
                side2Dim.Update(true);
                side2Dim.Draggable = false;

                //dim3
                side3Dim = new LorvaraGDimLinear();
                mainLayer.AddChild(side3Dim);
                side3Dim.Angle = 0;
                side3Dim.SetDefinitionPoint(new Vector3(xOffset + topflangwidth / 2 + span1 + span2, 25), GCoordinateSystem.World);
                side3Dim.SetExtensionPoint1(new Vector3(xOffset + topflangwidth / 2 + span1 + span2, 45), GCoordinateSystem.World);
                side3Dim.SetExtensionPoint2(new Vector3(basewidth + xOffset + topflangwidth / 2, 0), GCoordinateSystem.World);
                side3Dim.DimText = m_Model.SpanData.SpanLength1.ToString() + " m";
                side3Dim.Update(true);
                side3Dim.Draggable = false;
            }

            // First support: a flanged section 30 wide and 50 deep (25 + 25). It is offset to x 25
            // so its centre sits at 40 under the slab's left end, with its top at y 75, the slab
            // underside.
            LorvaraGUniversalCrossSection csect = new LorvaraGUniversalCrossSection();
            csect.TopFlangeThk = 5;
            csect.TopFlangeWidth = topflangwidth;
            csect.TopWebThk = 5;
            csect.TopHeight = 25;
            csect.BotFlangeThk = 5;
            csect.BotFlangeWidth = topflangwidth;
            csect.BotWebThk = 5;
            csect.BotHeight = 25;
            csect.OpeningDiameter = 0;
            csect.TwoParts = false;
            csect.Brush = Brushes.DarkGray;

            csect.OffsetBy(xOffset, 75, GCoordinateSystem.World);
            csect.UpdateGeometry();
            mainLayer.AddChild(csect);
            csect.Draggable = false;
            csect.Pickable = false;

            // Second support at xOffset + span1. With one span this is the far end (centre 440);
            // with two or three spans it is the first internal support.
            csect = new LorvaraGUniversalCrossSection();
            csect.TopFlangeThk = 5;
            csect.TopFlangeWidth = topflangwidth;
            csect.TopWebThk = 5;
            csect.TopHeight = 25;
            csect.BotFlangeThk = 5;
            csect.BotFlangeWidth = topflangwidth;
            csect.BotWebThk = 5;
            csect.BotHeight = 25;
            csect.OpeningDiameter = 0;
            csect.TwoParts = false;
            csect.OffsetBy(xOffset + span1, 75, GCoordinateSystem.World);
            csect.Brush = Brushes.DarkGray;
            csect.UpdateGeometry();
            mainLayer.AddChild(csect);
            csect.Draggable = false;
            csect.Pickable = false;


            // Two or more spans add a support at span1 + span2. That is the right end (centre 440)
            // for two spans and the second internal support for three.
            if (spantype > 1)
            {
                csect = new LorvaraGUniversalCrossSection();
                csect.TopFlangeThk = 5;
                csect.TopFlangeWidth = topflangwidth;
                csect.TopWebThk = 5;
                csect.TopHeight = 25;
                csect.BotFlangeThk = 5;
                csect.BotFlangeWidth = topflangwidth;
                csect.BotWebThk = 5;
                csect.BotHeight = 25;
                csect.OpeningDiameter = 0;
                csect.TwoParts = false;
                csect.OffsetBy(xOffset + span1 + span2, 75, GCoordinateSystem.World);
                csect.Brush = Brushes.DarkGray;
                csect.UpdateGeometry();
                mainLayer.AddChild(csect);
                csect.Draggable = false;
                csect.Pickable = false;
            }
            // Three spans only: the last support at span1 + span2 + span3 = 400.
            if (spantype == 3)
            {
                csect = new LorvaraGUniversalCrossSection();
                csect.TopFlangeThk = 5;
                csect.TopFlangeWidth = topflangwidth;
                csect.TopWebThk = 5;
                csect.TopHeight = 25;
                csect.BotFlangeThk = 5;
                csect.BotFlangeWidth = topflangwidth;
                csect.BotWebThk = 5;
                csect.BotHeight = 25;
                csect.OpeningDiameter = 0;
                csect.TwoParts = false;
                csect.OffsetBy(xOffset + span1 + span2 + span3, 75, GCoordinateSystem.World);
                csect.Brush = Brushes.DarkGray;
                csect.UpdateGeometry();
                mainLayer.AddChild(csect);
                csect.Draggable = false;
                csect.Pickable = false;
            }

            // Support-width dimension under the first support. Its definition point is 20 below
            // the section bottom (75 + 25 + 25 + 20 = 145), and its extension points sit at the
            // section's bottom corners, x 25 and 55. csect is whichever section was created last,
            // but every section has the same heights, so the result is unchanged.
            suppWidthDim = new LorvaraGDimLinear();
            suppWidthDim.Angle = 0;
            suppWidthDim.SetDefinitionPoint(new Vector3(xOffset, 75 + (float)csect.TopHeight + (float)csect.BotHeight + 20), GCoordinateSystem.World);
            suppWidthDim.SetExtensionPoint1(new Vector3(xOffset, 75 + (float)csect.TopHeight + (float)csect.BotHeight), GCoordinateSystem.World);
            suppWidthDim.SetExtensionPoint2(new Vector3(topflangwidth + xOffset, 75 + (float)csect.TopHeight + (float)csect.BotHeight), GCoordinateSystem.World);
            // The label shows the real support width in millimetres, not the drawn 30 units.
            suppWidthDim.DimText = m_Model.SpanData.SupportWidth.ToString() + " mm";

            suppWidthDim.Update(true);
            suppWidthDim.Draggable = false;

            mainLayer.AddChild(suppWidthDim);

            // Prop template: an open outline from (25,125) up to (25,75), across to (40,75) and
            // down to (40,125), 50 units like the support sections. Each prop below adds two
            // diagonals across its top 20 units, forming a cross.
            PointF[] P2 = new PointF[4];
            P2[0].X = xOffset;
            P2[0].Y = 75 + 50;
            P2[1].X = xOffset;
            P2[1].Y = 75;
            P2[2].X = xOffset + propwidth;
            P2[2].Y = 75;
            P2[3].X = xOffset + propwidth;
            P2[3].Y = 75 + 50;

            // Reset so that a propping option other than 1 or 2 leaves no prop dimension, and the
            // null check further down skips it.
            propDim = null;
            // One prop at the middle of each span. The template is built at xOffset and moved with
            // OffsetTo by a fraction of the spans. The prop dimension uses xOffset plus the same
            // fraction, so the two expressions must change together.
            if (DeckOption == 1) //DP1
            {
                GPolyline PropPoly2 = GPolyline.CreatePolyline();
                mainLayer.AddChild(PropPoly2);
                PropPoly2.Pen = new Pen(Color.Black, 0.1f);

                PropPoly2.AddPoints(P2, 0, GCoordinateSystem.World);
                PropPoly2.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                PropPoly2.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                PropPoly2.OffsetTo(span1 / 2, 0, GCoordinateSystem.World);

                PropPoly2.Update();
                PropPoly2.Closed = false;
                PropPoly2.Draggable = false;
                PropPoly2.Pickable = false;

                // With a single span the prop dimension sits under the only prop; with more spans
                // the block below places it under the prop in the second span instead.
                propDim = new LorvaraGDimLinear();
                if (spantype == 1)
                {
                    // Definition point at y 145, 20 below the prop bottom at 125. The extension
                    // points span the prop's 15-unit width.
                    propDim.SetDefinitionPoint(new Vector3(xOffset + span1 / 2, 75 + 70), GCoordinateSystem.World);
                    propDim.SetExtensionPoint1(new Vector3(xOffset + span1 / 2, 75 + 50), GCoordinateSystem.World);
                    propDim.SetExtensionPoint2(new Vector3(propwidth + xOffset + span1 / 2, 75 + 50), GCoordinateSystem.World);
                }

                if (spantype > 1)
                {
                    GPolyline PropPoly3 = GPolyline.CreatePolyline();
                    mainLayer.AddChild(PropPoly3);
                    PropPoly3.Pen = new Pen(Color.Black, 0.1f);

                    PropPoly3.AddPoints(P2, 0, GCoordinateSystem.World);
                    PropPoly3.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                    PropPoly3.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                    // Middle of the second span: span1 + span2 / 2, which is 240 + 80 = 320 for 6
                    // m / 4 m.
                    PropPoly3.OffsetTo(span1 + span2 / 2, 0, GCoordinateSystem.World);

                    PropPoly3.Update();
                    PropPoly3.Closed = false;
                    PropPoly3.Draggable = false;
                    PropPoly3.Pickable = false;

                    propDim.SetDefinitionPoint(new Vector3(xOffset + span1 + span2 / 2, 75 + 70), GCoordinateSystem.World);
                    propDim.SetExtensionPoint1(new Vector3(xOffset + span1 + span2 / 2, 75 + 50), GCoordinateSystem.World);
                    propDim.SetExtensionPoint2(new Vector3(propwidth + xOffset + span1 + span2 / 2, 75 + 50), GCoordinateSystem.World);
                }
                // Three spans add a prop at the middle of the third span; the dimension stays on
                // the prop in the second span.
                if (spantype == 3)
                {
                    GPolyline PropPoly4 = GPolyline.CreatePolyline();
                    mainLayer.AddChild(PropPoly4);
                    PropPoly4.Pen = new Pen(Color.Black, 0.1f);

                    PropPoly4.AddPoints(P2, 0, GCoordinateSystem.World);
                    PropPoly4.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                    PropPoly4.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                    PropPoly4.OffsetTo(span1 + span2 + span3 / 2, 0, GCoordinateSystem.World);

                    PropPoly4.Update();
                    PropPoly4.Closed = false;
                    PropPoly4.Draggable = false;
                    PropPoly4.Pickable = false;
                }
            }
            else if (DeckOption == 2) //DP2
            {
                // Two props per span, at one and two thirds of its length, for example 80 and 160
                // for a 240-unit first span.
                GPolyline PropPoly3 = GPolyline.CreatePolyline();
                mainLayer.AddChild(PropPoly3);
                PropPoly3.Pen = new Pen(Color.Black, 0.1f);

                PropPoly3.AddPoints(P2, 0, GCoordinateSystem.World);
                PropPoly3.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                PropPoly3.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                PropPoly3.OffsetTo(span1 / 3, 0, GCoordinateSystem.World);

                PropPoly3.Update();
                PropPoly3.Closed = false;
                PropPoly3.Draggable = false;
                PropPoly3.Pickable = false;

                GPolyline PropPoly4 = GPolyline.CreatePolyline();
                mainLayer.AddChild(PropPoly4);
                PropPoly4.Pen = new Pen(Color.Black, 0.1f);

                PropPoly4.AddPoints(P2, 0, GCoordinateSystem.World);
                PropPoly4.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                PropPoly4.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                // span1 is a float, so multiplying by 2 before dividing by 3 gives two thirds of
                // the span without integer truncation.
                PropPoly4.OffsetTo(span1 * 2 / 3, 0, GCoordinateSystem.World);

                PropPoly4.Update();
                PropPoly4.Closed = false;
                PropPoly4.Draggable = false;
                PropPoly4.Pickable = false;

                // For a single span the dimension goes under the second prop, at two thirds. With
                // more spans it goes under the first prop of the second span, as set further down.
                propDim = new LorvaraGDimLinear();
                if (spantype == 1)
                {
                    propDim.SetDefinitionPoint(new Vector3(xOffset + (float)span1 * 2 / 3, 75 + 70), GCoordinateSystem.World);
                    propDim.SetExtensionPoint1(new Vector3(xOffset + (float)span1 * 2 / 3, 75 + 50), GCoordinateSystem.World);
                    propDim.SetExtensionPoint2(new Vector3(propwidth + xOffset + (float)span1 * 2 / 3, 75 + 50), GCoordinateSystem.World);
                }

                if (spantype > 1)
                {
                    GPolyline PropPoly5 = GPolyline.CreatePolyline();
                    mainLayer.AddChild(PropPoly5);
                    PropPoly5.Pen = new Pen(Color.Black, 0.1f);

                    PropPoly5.AddPoints(P2, 0, GCoordinateSystem.World);
                    PropPoly5.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                    PropPoly5.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                    PropPoly5.OffsetTo(span1 + span2 / 3, 0, GCoordinateSystem.World);

                    PropPoly5.Update();
                    PropPoly5.Closed = false;
                    PropPoly5.Draggable = false;
                    PropPoly5.Pickable = false;

                    GPolyline PropPoly6 = GPolyline.CreatePolyline();
                    mainLayer.AddChild(PropPoly6);
                    PropPoly6.Pen = new Pen(Color.Black, 0.1f);

                    PropPoly6.AddPoints(P2, 0, GCoordinateSystem.World);
                    PropPoly6.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                    PropPoly6.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                    // Second prop of the second span, at span1 + two thirds of span2: 240 + 106.7
                    // = 346.7 in the 6 m / 4 m example.
                    PropPoly6.OffsetTo(span1 + span2 * 2 / 3, 0, GCoordinateSystem.World);

                    PropPoly6.Update();
                    PropPoly6.Closed = false;
                    PropPoly6.Draggable = false;
                    PropPoly6.Pickable = false;

                    propDim.SetDefinitionPoint(new Vector3(xOffset + span1 + span2 / 3, 75 + 70), GCoordinateSystem.World);
                    propDim.SetExtensionPoint1(new Vector3(xOffset + span1 + span2 / 3, 75 + 50), GCoordinateSystem.World);
                    propDim.SetExtensionPoint2(new Vector3(propwidth + xOffset + span1 + span2 / 3, 75 + 50), GCoordinateSystem.World);
                }

                if (spantype == 3)
                {
                    GPolyline PropPoly7 = GPolyline.CreatePolyline();
                    mainLayer.AddChild(PropPoly7);
                    PropPoly7.Pen = new Pen(Color.Black, 0.1f);

                    PropPoly7.AddPoints(P2, 0, GCoordinateSystem.World);
                    PropPoly7.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                    PropPoly7.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                    PropPoly7.OffsetTo(span1 + span2 + span3 / 3, 0, GCoordinateSystem.World);

                    PropPoly7.Update();
                    PropPoly7.Closed = false;
                    PropPoly7.Draggable = false;
                    PropPoly7.Pickable = false;

                    GPolyline PropPoly8 = GPolyline.CreatePolyline();
                    mainLayer.AddChild(PropPoly8);
                    PropPoly8.Pen = new Pen(Color.Black, 0.1f);

                    PropPoly8.AddPoints(P2, 0, GCoordinateSystem.World);
                    PropPoly8.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                    PropPoly8.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                    PropPoly8.OffsetTo(span1 + span2 + span3 * 2 / 3, 0, GCoordinateSystem.World);

                    PropPoly8.Update();
                    PropPoly8.Closed = false;
                    PropPoly8.Draggable = false;
                    PropPoly8.Pickable = false;
                }
            }

            // Added only when a propping option created it. The label is the real prop width in
            // millimetres.
            if (propDim != null)
            {
                mainLayer.AddChild(propDim);
                propDim.Angle = 0;
                propDim.DimText = m_Model.SpanData.DeckPropWidth.ToString() + " mm";
                propDim.Angle = 0;
                propDim.Update(true);
            }

            // Axes are hidden and the view is fitted to its contents; auto-fit is switched on for
            // later resizes.
            DrawingCanvas.ShowAxes(false);
            DrawingCanvas.ZoomToFit();
            DrawingCanvas.AutoZoomToFitOnResize = true;

            // Runs on every draw. AddEvents removes the handlers before adding them, so each stays
            // attached only once.
            AddEvents();
        }

        /// <summary>
        /// Draws the BS layout from the stored model: up to two drawn spans over two or three
        /// supports, with props and dimensions. The slab is a rectangle, or for three spans an
        /// outline ending in a break mark. It uses the same coordinate scheme as ShowECGraph,
        /// starting at 40, the centre of the first support, and it needs m_Model set by UpdateView
        /// first.
        /// </summary>
        public void ShowBSGraph()
        {
            float topflangwidth = 30;
            int spantype = m_Model.SpanData.SpanType.PrisaviaValue;
            int DeckOption = m_Model.SpanData.DeckProppingNumber.PrisaviaValue;
            float propwidth = 15;
            float baseLength = 400; //distance between the inner sides of flat webs
            // span2 is 0 for a single span, which collapses every second-span position onto the
            // end of the first span.
            float span2 = 0; //second span
            //calculating variable spans
            if (spantype == 2)//two span with variable length
            {
                float temp = (float)m_Model.SpanData.SpanLength1;
                float temp2 = (float)m_Model.SpanData.SpanLength2;
                if (temp == 0)
                {
                    temp = 0.000001f;
                }
                if (temp2 == 0)
                {
                    temp2 = 0.000001f;
                }
                // Same proportional split as the EC layout: span1 = 400·L1/(L1+L2), with zero
                // lengths replaced by 1e-6. For 6 m and 4 m this gives 240 and 160.
                temp = 400 / (1 + temp2 / temp);
                temp2 = 400 - temp;
                baseLength = temp; //span1
                span2 = temp2;
            }
            else if (spantype == 3)//three spans
            {
                //calculating the spans of equal lenght
                baseLength = 200;
                // Three spans are drawn as two equal 200-unit spans, followed by a slab extension
                // that ends in a break mark.
                span2 = 200;
            }
            //second line contains length of the slab
            float d1Upper;
            // d1Upper is the drawn slab length from the first support to the last one. It is 400
            // for every span type: the first span alone, or both drawn spans together.
            if (spantype == 1)//single span (cantilever or single span)
            {
                d1Upper = baseLength;
            }
            else //rest
            {
                d1Upper = baseLength + span2;
            }

            if (spantype == 3)
            {
                // The slab runs from x 40 past the last support by sspt = 50 to 490, then ends
                // with a break mark through (495,65), (485,70) and (490,75).
                int sspt = 50;
                PointF[] p2 = new PointF[7];
                p2[0].X = xOffset + topflangwidth / 2;
                p2[0].Y = 55;
                p2[1].X = xOffset + topflangwidth / 2 + d1Upper + sspt;
                p2[1].Y = 55;
                p2[2].X = xOffset + topflangwidth / 2 + d1Upper + sspt + 5;
                p2[2].Y = 65;
                p2[3].X = xOffset + topflangwidth / 2 + d1Upper + sspt - 5;
                p2[3].Y = 70;
                p2[4].X = xOffset + topflangwidth / 2 + d1Upper + sspt;
                p2[4].Y = 75;
                p2[5].X = xOffset + topflangwidth / 2;
                p2[5].Y = 75;
                p2[6].X = xOffset + topflangwidth / 2;
                p2[6].Y = 55;

                GPolyline poly = GPolyline.CreatePolyline();
                poly.Pen = new Pen(Color.Black, 0.1f);
                mainLayer.AddChild(poly);
                poly.AddPoints(p2, 0, GCoordinateSystem.World);
                poly.Brush = m_slabColor;
                poly.Closed = true;
                poly.Draggable = false;
                poly.Pickable = false;
            }
            else
            {
                // Other span types get a filled 20-deep rectangle from (40,55) that is d1Upper
                // long, given in Presentation coordinates.
                GRectangle rect = GRectangle.CreateRectangle();
                mainLayer.AddChild(rect);
                rect.SetData(xOffset + topflangwidth / 2, 55, d1Upper, 20, GCoordinateSystem.Presentation);
                rect.IsFilledArea = true;
                rect.Brush = m_slabColor;
                rect.Draggable = false;
                rect.Pickable = false;
            }

            //dimensioning
            if (spantype == 1)
            {
                // A single span gets one dimension over the full 400 units, labelled SpanLength1.
                side1Dim = new LorvaraGDimLinear();
                mainLayer.AddChild(side1Dim);
                side1Dim.Angle = 0;
                side1Dim.SetDefinitionPoint(new Vector3(xOffset + topflangwidth / 2, 25), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint1(new Vector3(xOffset + topflangwidth / 2, 45), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint2(new Vector3(d1Upper + xOffset + topflangwidth / 2, 0), GCoordinateSystem.World);
                side1Dim.DimText = m_Model.SpanData.SpanLength1.ToString() + " m";
                side1Dim.Update(true);
                side1Dim.Draggable = false;
            }
            else
            {
                // With more spans, the first dimension ends at the internal support (40 +
                // baseLength) and the second runs from there to the end. The second label is
                // SpanLength2 for two spans and SpanLength1 for three, whose drawn spans are
                // equal.
                side1Dim = new LorvaraGDimLinear();
                mainLayer.AddChild(side1Dim);
                side1Dim.Angle = 0;
                side1Dim.SetDefinitionPoint(new Vector3(xOffset + topflangwidth / 2, 25), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint1(new Vector3(xOffset + topflangwidth / 2, 45), GCoordinateSystem.World);
                side1Dim.SetExtensionPoint2(new Vector3(baseLength + xOffset + topflangwidth / 2, 0), GCoordinateSystem.World);
                side1Dim.DimText = m_Model.SpanData.SpanLength1.ToString() + " m";
                side1Dim.Update(true);
                side1Dim.Draggable = false;

                //dim2
                side2Dim = new LorvaraGDimLinear();
                mainLayer.AddChild(side2Dim);
                side2Dim.Angle = 0;
                side2Dim.SetDefinitionPoint(new Vector3(xOffset + topflangwidth / 2 + baseLength, 25), GCoordinateSystem.World);
                side2Dim.SetExtensionPoint1(new Vector3(xOffset + topflangwidth / 2 + baseLength, 45), GCoordinateSystem.World);
                side2Dim.SetExtensionPoint2(new Vector3(d1Upper + xOffset + topflangwidth / 2, 0), GCoordinateSystem.World);
                if (spantype == 2)
                {
                    side2Dim.DimText = m_Model.SpanData.SpanLength2.ToString() + " m";
                }
                else
                {
                    side2Dim.DimText = m_Model.SpanData.SpanLength1.ToString() + " m";
                }
                side2Dim.Update(true);
                side2Dim.Draggable = false;
            }

            // First support, centred at 40 under the slab start with its top at 75. The second
            // sits at the end of the first drawn span, and a third is added at baseLength + span2
            // when there is more than one span.
            LorvaraGUniversalCrossSection csect = new LorvaraGUniversalCrossSection();
            csect.TopFlangeThk = 5;
            csect.TopFlangeWidth = topflangwidth;
            csect.TopWebThk = 5;
            csect.TopHeight = 25;
            csect.BotFlangeThk = 5;
            csect.BotFlangeWidth = topflangwidth;
            csect.BotWebThk = 5;
            csect.BotHeight = 25;
            csect.OpeningDiameter = 0;
            csect.TwoParts = false;
            csect.Brush = Brushes.DarkGray;
            csect.OffsetBy(xOffset, 75, GCoordinateSystem.World);
            csect.UpdateGeometry();
            mainLayer.AddChild(csect);
            csect.Draggable = false;
            csect.Pickable = false;

            csect = new LorvaraGUniversalCrossSection();
            csect.TopFlangeThk = 5;
            csect.TopFlangeWidth = topflangwidth;
            csect.TopWebThk = 5;
            csect.TopHeight = 25;
            csect.BotFlangeThk = 5;
            csect.BotFlangeWidth = topflangwidth;
            csect.BotWebThk = 5;
            csect.BotHeight = 25;
            csect.OpeningDiameter = 0;
            csect.TwoParts = false;
            csect.OffsetBy(xOffset + baseLength, 75, GCoordinateSystem.World);
            csect.Brush = Brushes.DarkGray;
            csect.UpdateGeometry();
            mainLayer.AddChild(csect);
            csect.Draggable = false;
            csect.Pickable = false;

            if (spantype != 1)
            {
                csect = new LorvaraGUniversalCrossSection();
                csect.TopFlangeThk = 5;
                csect.TopFlangeWidth = topflangwidth;
                csect.TopWebThk = 5;
                csect.TopHeight = 25;
                csect.BotFlangeThk = 5;
                csect.BotFlangeWidth = topflangwidth;
                csect.BotWebThk = 5;
                csect.BotHeight = 25;
                csect.OpeningDiameter = 0;
                csect.TwoParts = false;
                csect.OffsetBy(xOffset + baseLength + span2, 75, GCoordinateSystem.World);
                csect.Brush = Brushes.DarkGray;
                csect.UpdateGeometry();
                mainLayer.AddChild(csect);
                csect.Draggable = false;
                csect.Pickable = false;
            }

            // Same support-width dimension as in the EC layout: under the first support from x 25
            // to 55 at y 125, with its line at 145.
            suppWidthDim = new LorvaraGDimLinear();
            suppWidthDim.Angle = 0;
            suppWidthDim.SetDefinitionPoint(new Vector3(xOffset, 75 + (float)csect.TopHeight + (float)csect.BotHeight + 20), GCoordinateSystem.World);
            suppWidthDim.SetExtensionPoint1(new Vector3(xOffset, 75 + (float)csect.TopHeight + (float)csect.BotHeight), GCoordinateSystem.World);
            suppWidthDim.SetExtensionPoint2(new Vector3(topflangwidth + xOffset, 75 + (float)csect.TopHeight + (float)csect.BotHeight), GCoordinateSystem.World);
            suppWidthDim.DimText = m_Model.SpanData.SupportWidth.ToString() + " mm";

            suppWidthDim.Update(true);
            suppWidthDim.Draggable = false;

            mainLayer.AddChild(suppWidthDim);

            // Same prop template as in the EC layout, moved into place by OffsetTo below.
            PointF[] P2 = new PointF[4];
            P2[0].X = xOffset;
            P2[0].Y = 75 + 50;
            P2[1].X = xOffset;
            P2[1].Y = 75;
            P2[2].X = xOffset + propwidth;
            P2[2].Y = 75;
            P2[3].X = xOffset + propwidth;
            P2[3].Y = 75 + 50;

            propDim = null;
            // One prop at mid-span of each drawn span. The dimension goes on the second span's
            // prop when there is one, otherwise on the first.
            if (DeckOption == 1)
            {
                GPolyline PropPoly2 = GPolyline.CreatePolyline();
                mainLayer.AddChild(PropPoly2);
                PropPoly2.Pen = new Pen(Color.Black, 0.1f);

                PropPoly2.AddPoints(P2, 0, GCoordinateSystem.World);
                PropPoly2.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                PropPoly2.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                PropPoly2.OffsetTo(baseLength / 2, 0, GCoordinateSystem.World);

                PropPoly2.Update();
                PropPoly2.Closed = false;
                PropPoly2.Draggable = false;
                PropPoly2.Pickable = false;

                if (spantype != 1)
                {
                    GPolyline PropPoly3 = GPolyline.CreatePolyline();
                    mainLayer.AddChild(PropPoly3);
                    PropPoly3.Pen = new Pen(Color.Black, 0.1f);

                    PropPoly3.AddPoints(P2, 0, GCoordinateSystem.World);
                    PropPoly3.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                    PropPoly3.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                    // For 6 m / 4 m this is 240 + 160 / 2 = 320.
                    PropPoly3.OffsetTo(baseLength + span2 / 2, 0, GCoordinateSystem.World);

                    PropPoly3.Update();
                    PropPoly3.Closed = false;
                    PropPoly3.Draggable = false;
                    PropPoly3.Pickable = false;

                    propDim = new LorvaraGDimLinear();
                    propDim.SetDefinitionPoint(new Vector3(xOffset + baseLength + span2 / 2, 75 + 70), GCoordinateSystem.World);
                    propDim.SetExtensionPoint1(new Vector3(xOffset + baseLength + span2 / 2, 75 + 50), GCoordinateSystem.World);
                    propDim.SetExtensionPoint2(new Vector3(propwidth + xOffset + baseLength + span2 / 2, 75 + 50), GCoordinateSystem.World);
                }
                else
                {
                    propDim = new LorvaraGDimLinear();
                    propDim.SetDefinitionPoint(new Vector3(xOffset + baseLength / 2, 75 + 70), GCoordinateSystem.World);
                    propDim.SetExtensionPoint1(new Vector3(xOffset + baseLength / 2, 75 + 50), GCoordinateSystem.World);
                    propDim.SetExtensionPoint2(new Vector3(propwidth + xOffset + baseLength / 2, 75 + 50), GCoordinateSystem.World);
                }
            }
            else if (DeckOption == 2)
            {
                // Props at the thirds of each drawn span. The dimension goes under the first prop
                // of the second span, or under the second prop when there is only one span.
                GPolyline PropPoly3 = GPolyline.CreatePolyline();
                mainLayer.AddChild(PropPoly3);
                PropPoly3.Pen = new Pen(Color.Black, 0.1f);

                PropPoly3.AddPoints(P2, 0, GCoordinateSystem.World);
                PropPoly3.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                PropPoly3.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                // For a single span the props are at 400 / 3 = 133.3 and 266.7.
                PropPoly3.OffsetTo((baseLength / 3), 0, GCoordinateSystem.World);

                PropPoly3.Update();
                PropPoly3.Closed = false;
                PropPoly3.Draggable = false;
                PropPoly3.Pickable = false;

                GPolyline PropPoly4 = GPolyline.CreatePolyline();
                mainLayer.AddChild(PropPoly4);
                PropPoly4.Pen = new Pen(Color.Black, 0.1f);

                PropPoly4.AddPoints(P2, 0, GCoordinateSystem.World);
                PropPoly4.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                PropPoly4.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                PropPoly4.OffsetTo((baseLength * 2 / 3), 0, GCoordinateSystem.World);

                PropPoly4.Update();
                PropPoly4.Closed = false;
                PropPoly4.Draggable = false;
                PropPoly4.Pickable = false;

                if (spantype != 1)
                {
                    GPolyline PropPoly5 = GPolyline.CreatePolyline();
                    mainLayer.AddChild(PropPoly5);
                    PropPoly5.Pen = new Pen(Color.Black, 0.1f);

                    PropPoly5.AddPoints(P2, 0, GCoordinateSystem.World);
                    PropPoly5.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                    PropPoly5.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                    PropPoly5.OffsetTo(baseLength + span2 / 3, 0, GCoordinateSystem.World);

                    PropPoly5.Update();
                    PropPoly5.Closed = false;
                    PropPoly5.Draggable = false;
                    PropPoly5.Pickable = false;

                    GPolyline PropPoly6 = GPolyline.CreatePolyline();
                    mainLayer.AddChild(PropPoly6);
                    PropPoly6.Pen = new Pen(Color.Black, 0.1f);

                    PropPoly6.AddPoints(P2, 0, GCoordinateSystem.World);
                    PropPoly6.AddLine(xOffset + propwidth, 75, xOffset, 75 + 20, GCoordinateSystem.World);
                    PropPoly6.AddLine(xOffset, 75, xOffset + propwidth, 75 + 20, GCoordinateSystem.World);

                    PropPoly6.OffsetTo(baseLength + span2 * 2 / 3, 0, GCoordinateSystem.World);

                    PropPoly6.Update();
                    PropPoly6.Closed = false;
                    PropPoly6.Draggable = false;
                    PropPoly6.Pickable = false;

                    propDim = new LorvaraGDimLinear();
                    propDim.SetDefinitionPoint(new Vector3(xOffset + baseLength + span2 / 3, 75 + 70), GCoordinateSystem.World);
                    propDim.SetExtensionPoint1(new Vector3(xOffset + baseLength + span2 / 3, 75 + 50), GCoordinateSystem.World);
                    propDim.SetExtensionPoint2(new Vector3(propwidth + xOffset + baseLength + span2 / 3, 75 + 50), GCoordinateSystem.World);
                }
                else
                {
                    propDim = new LorvaraGDimLinear();
                    propDim.SetDefinitionPoint(new Vector3(xOffset + baseLength * 2 / 3, 75 + 70), GCoordinateSystem.World);
                    propDim.SetExtensionPoint1(new Vector3(xOffset + baseLength * 2 / 3, 75 + 50), GCoordinateSystem.World);
                    propDim.SetExtensionPoint2(new Vector3(propwidth + xOffset + baseLength * 2 / 3, 75 + 50), GCoordinateSystem.World);
                }
            }

            // Added only when a propping option created it, labelled with the real prop width in
            // millimetres.
            if (propDim != null)
            {
                mainLayer.AddChild(propDim);
                propDim.Angle = 0;
                propDim.DimText = m_Model.SpanData.DeckPropWidth.ToString() + " mm";
                propDim.Angle = 0;
                propDim.Update(true);
            }

            // A hidden line from x d1Upper to d1Upper + 100 at y 5, that is from 400 to 500. It
            // draws nothing but stays a child of the layer.
            GLine CLine = GLine.CreateLine();
            mainLayer.AddChild(CLine);
            CLine.SetStartPoint(d1Upper + 0, 5, GCoordinateSystem.World);
            CLine.SetEndPoint(d1Upper + 100, 5, GCoordinateSystem.World);
            CLine.Visible = false;


            DrawingCanvas.ShowAxes(false);
            DrawingCanvas.ZoomToFit();
            DrawingCanvas.AutoZoomToFitOnResize = true;

            AddEvents();
        }

        #endregion

        #region 事件

        /// <summary>
        /// Detaching before attaching lets this run safely on every Show call. Without the -=
        /// lines, each redraw would add another copy of each handler, and one click would raise
        /// SetFocus several times.
        /// </summary>
        private void AddEvents()
        {
            DrawingCanvas.InputEventManager.Click -= OnCanvasClick;
            DrawingCanvas.InputEventManager.MouseMove -= OnCanvasMouseMove;
            DrawingCanvas.InputEventManager.MouseLeave -= onCanvasMouseLeave;
            DrawingCanvas.InputEventManager.Click += OnCanvasClick;
            DrawingCanvas.InputEventManager.MouseMove += OnCanvasMouseMove;
            DrawingCanvas.InputEventManager.MouseLeave += onCanvasMouseLeave;
        }
        /// <summary>
        /// Highlights a hovered dimension in red and shows a hand cursor; any other element or
        /// empty space brings back the arrow. Nothing here turns the dimension black again;
        /// onCanvasMouseLeave does that.
        /// </summary>
        private void OnCanvasMouseMove(object sender, GInputEventArgs e)
        {
            GElementBase picked = e.PickedElement;
            if (picked == suppWidthDim || picked == side1Dim || picked == side2Dim || picked == propDim)
            {
                var dimLine = picked as LorvaraGDimLinear;
                // If nothing is picked while propDim, side2Dim or suppWidthDim is null, the
                // comparison above matches null == null. The cast then gives null, and the method
                // returns without changing the cursor.
                if (dimLine == null)
                    return;
                // The style is changed on the dimension object itself, so it lasts until
                // onCanvasMouseLeave restores it or a redraw replaces the object.
                dimLine.TextBrush = Brushes.Red;
                dimLine.Pen = Pens.Red;
                Cursor = Cursors.Hand;
            }
            else
            {
                Cursor = Cursors.Arrow;
            }
        }
        /// <summary>
        /// Restores black text and lines on the element reported when the mouse leaves. The same
        /// null match and guard as in the move handler apply here.
        /// </summary>
        private void onCanvasMouseLeave(object sender, GInputEventArgs e)
        {
            GElementBase picked = e.PickedElement;
            if (picked == suppWidthDim || picked == side1Dim || picked == side2Dim || picked == propDim)
            {
                var dimLine = picked as LorvaraGDimLinear;
                if (dimLine == null)
                    return;
                dimLine.TextBrush = Brushes.Black;
                dimLine.Pen = Pens.Black;
            }
        }

        /// <summary>
        /// Turns a click on a dimension into a SetFocus call with the name of the model property
        /// that dimension shows. The early return for an empty pick stops null fields from matching
        /// a null element.
        /// </summary>
        private void OnCanvasClick(object sender, GInputEventArgs e)
        {
            if (e.PickedElement == null)
                return;
            // This check stands on its own; the other dimensions form an if/else chain below.
            // Since one element is picked, one name is sent.
            if (e.PickedElement == suppWidthDim)
            {
                if (SetFocus != null)
                {
                    // GetProName receives an expression selecting SupportWidth on the model type,
                    // and its result goes to the listeners. The event is raised only when it has a
                    // subscriber.
                    SetFocus(TORVONIXShared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SupportWidth));
                }
            }
            if (e.PickedElement == propDim)
            {
                if (SetFocus != null)
                {
                    SetFocus(TORVONIXShared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.DeckPropWidth));
                }
            }
            else if (e.PickedElement == side1Dim)
            {
                if (SetFocus != null)
                {
                    SetFocus(TORVONIXShared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SpanLength1));
                }
            }
            else if (e.PickedElement == side2Dim)
            {
                // The second span dimension maps to SpanLength1 for a single-span model and to
                // SpanLength2 otherwise, which matches its two-span label.
                if (m_Model.SpanData.SpanType == LorvaraTORVONIXSpanType.SINGLESPAN)
                {
                    if (SetFocus != null)
                    {
                        SetFocus(TORVONIXShared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SpanLength1));
                    }
                }
                else
                {
                    if (SetFocus != null)
                    {
                        SetFocus(TORVONIXShared.LorvaraReflectProUtil.GetProName<LorvaraTORVONIXModelData>(s => s.SpanData.SpanLength2));
                    }
                }
            }
        }

        /// <summary>
        /// Raised from OnCanvasClick with a property name of LorvaraTORVONIXModelData.
        /// </summary>
        public event SetFocusEventHandler SetFocus;

        #endregion

        #region 变量

        /// <summary>
        /// Created once in the constructor. DrawingCanvas is the canvas that holds the layer and
        /// carries the input events.
        /// </summary>
        private GEditor editor;
        private GDrawingCanvas DrawingCanvas;

        /// <summary>
        /// The dimensions last assigned by a Show method. The mouse handlers recognise them by
        /// reference comparison with the picked element.
        /// </summary>
        private LorvaraGDimLinear side1Dim = null;
        private LorvaraGDimLinear side2Dim = null;
        private LorvaraGDimLinear side3Dim = null;
        private LorvaraGDimLinear suppWidthDim;
        private LorvaraGDimLinear propDim;

        /// <summary>
        /// The one layer holding the whole drawing: UpdateView clears it and ToImage renders it.
        /// </summary>
        private GLayer mainLayer;
        /// <summary>
        /// Model from the last UpdateView call. It is null until then, and the Show methods and
        /// OnCanvasClick dereference it.
        /// </summary>
        private LorvaraTORVONIXModelData m_Model;

        private const int ScaleSupWidth = 30;
        private const int ScalePropWidth = 15;

        /// <summary>
        /// Left margin in drawing units, at the first support's left edge. The support's centre, 25
        /// + 15 = 40, is where the slab and the dimensions start.
        /// </summary>
        private const int xOffset = 25;
        private const int yOffset = 25;

        /// <summary>
        /// Slab fill with alpha 100 out of 255, so the slab is drawn translucent.
        /// </summary>
        private SolidBrush m_slabColor = new SolidBrush(Color.FromArgb(100, 0xF7, 0xC2, 0xCC));
        #endregion
    }
}
