using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BrisaTro;
using GLib;
using TORVONIXAnalysisOutput;
using TORVONIXDataModel;
using TORVONIXShared.DataStructure;
using Xunit;
using ZenleRio.UIControllers;

namespace TORVONIX.Tests
{
    /// <summary>
    /// The input drawings (job 11) and the report images (job 12). Controls need an X display,
    /// so these run under xvfb-run.
    /// </summary>
    public class DrawingTests
    {
        /// <summary>
        /// A new calculation from the defaults, with the few inputs the drawings are checked
        /// against set explicitly.
        /// </summary>
        private static LorvaraTORVONIXModelData Model()
        {
            var m = LorvaraTORVONIXModelFactory.CreateModel("Calculation 1", LorvaraTORVONIXCurVersion.TORVONIX, LorvaraTORVONIXLocale.UK, LorvaraTORVONIXDesignCode.Eurocode);
            m.ProfileData.Name = "MetFloor60";
            m.SlabData.Depth = 150;
            m.BarData.Diameter = LorvaraTORVONIXBarDiameter._12;
            m.BarData.AxisDistance = 30;
            m.ReinforcementData.ReinforcementType = LorvaraTORVONIXReinforcementType.Mesh;
            m.SpanData.SpanType = LorvaraTORVONIXSpanType.SINGLESPAN;
            m.SpanData.SpanLength1 = 6;
            m.SlabData.Continuity = LorvaraTORVONIXSlabContinuity.Convert(0);
            return m;
        }

        private static int Count(Image image, Func<Color, bool> match)
        {
            var bmp = (Bitmap)image;
            int n = 0;
            for (int x = 0; x < bmp.Width; x++)
                for (int y = 0; y < bmp.Height; y++)
                    if (match(bmp.GetPixel(x, y))) n++;
            return n;
        }

        /// <summary>A click at a world point of the control's drawing, as WinForms delivers it.</summary>
        private static void ClickAt(Control control, double x, double y)
        {
            var canvas = control.Controls.OfType<GEditor>().Single().DrawingCanvas;
            Vector3 p = canvas.WorldToScreen(new Vector3(x, y));
            typeof(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(canvas, new object[] { new MouseEventArgs(MouseButtons.Left, 1, (int)Math.Round(p.X), (int)Math.Round(p.Y), 0) });
        }

        [Fact]
        public void CrossSectionDrawsMeshOrFibreAsTheModelSaysAndFocusesTheClickedBar()
        {
            var graph = new LorvaraTORVONIXCrossSectionGraph { Width = 300, Height = 200 };
            string focus = null;
            graph.SetFocus += name => focus = name;
            var model = Model();
            Func<Color, bool> green = c => c.A > 100 && c.G > 90 && c.R < 60 && c.B < 60;

            graph.UpdateView(model);
            Image meshImage = graph.ToImage();
            Assert.InRange(meshImage.Width, 400, 500);   // a 500-unit slab and its labels × 0.8
            Assert.Equal(0, Count(meshImage, green));

            // The bar of the 60 deck sits at x 245, one axis distance above the slab bottom.
            ClickAt(graph, 245, 60 + 150 - 30);
            Assert.Equal("BarData", focus);

            model.ReinforcementData.ReinforcementType = LorvaraTORVONIXReinforcementType.Fibre;
            graph.UpdateView(model);
            Assert.True(Count(graph.ToImage(), green) > 50);
        }

        [Fact]
        public void AddLoadsDrawsOneBoxPerLoadAndFocusesTheClickedOne()
        {
            var model = Model();
            model.AdditionalParallelLoads.Add(new LorvaraTORVONIXParallelLoad { Number = 1, Color = "#FF0000", Name = "a", StartDistance = 1000, EndDistance = 3000, Width = 600 });
            model.AdditionalParallelLoads.Add(new LorvaraTORVONIXParallelLoad { Number = 2, Color = "#0000FF", Name = "b", StartDistance = 4000, EndDistance = 4500, Width = 300 });
            model.AdditionalPointLoads.Add(new LorvaraTORVONIXPointLoad { Number = 1, Color = "#00FF00", Name = "c", Location = 5000, Length = 500, Width = 300 });
            var graph = new LorvaraTORVONIXAddLoadsGraph { Width = 350, Height = 250 };
            string focus = null;
            graph.SetFocus += name => focus = name;

            graph.UpdateView(model);
            Image image = graph.ToImage();
            foreach (Color colour in new[] { Color.Red, Color.Blue, Color.Lime })
                Assert.True(Count(image, c => c.ToArgb() == colour.ToArgb()) > 20, colour.Name);

            // Load 1 spans x 35.8 to 107.5 (scale 0.2 / 6 m, from x 2.5), centred on y 50.
            ClickAt(graph, 70, 50);
            Assert.Equal("Load_Parallel_1", focus);
        }

        [Fact]
        public void AddLoadsWithZeroSpanPaintsAndGivesAnImage()
        {
            var model = Model();
            model.SpanData.SpanLength1 = 0;
            model.AdditionalParallelLoads.Add(new LorvaraTORVONIXParallelLoad { Number = 1, Color = "#FF0000", Name = "a", StartDistance = 1000, EndDistance = 3000, Width = 600 });
            model.AdditionalPointLoads.Add(new LorvaraTORVONIXPointLoad { Number = 1, Color = "#00FF00", Name = "c", Location = 5000, Length = 500, Width = 300 });
            var graph = new LorvaraTORVONIXAddLoadsGraph { Width = 350, Height = 250 };

            graph.UpdateView(model);
            graph.DrawToBitmap(new Bitmap(350, 250), new Rectangle(0, 0, 350, 250));
            Assert.NotNull(graph.ToImage());
        }

        [Fact]
        public void GeneralArrangementDrawsThePropsTheModelHasAndFocusesTheSupportWidth()
        {
            var model = Model();
            var graph = new LorvaraTORVONIXGeneralArrangementGraph { Width = 500, Height = 150 };
            string focus = null;
            graph.SetFocus += name => focus = name;
            Func<Color, bool> dark = c => c.A > 100 && c.R < 90 && c.G < 90 && c.B < 90;
            var counts = new int[3];
            for (int props = 0; props < 3; props++)
            {
                model.SpanData.DeckProppingNumber = LorvaraTORVONIXDeckProppingNumber.Convert(props);
                graph.UpdateView(model);
                counts[props] = Count(graph.ToImage(), dark);
            }
            Assert.True(counts[0] < counts[1] && counts[1] < counts[2], string.Join(",", counts));

            // The support-width dimension line runs at y 145 from x 25 to 55.
            ClickAt(graph, 40, 145);
            Assert.Equal("SupportWidth", focus);
            focus = null;
            ClickAt(graph, 40, 400);   // empty canvas
            Assert.Null(focus);
        }

        [Fact]
        public void DiaImgDrawsTheDiagramAndCopesWithNoData()
        {
            var data = new LorvaraTORVONIXGraphOutput();
            for (int i = 0; i <= 12; i++)
                data.Add(i * 0.5f, (float)(i * 0.5 * (6 - i * 0.5)));
            Func<Color, bool> blue = c => c.B > 200 && c.R < 60 && c.G < 60;

            Image image = ImageUtilities.DiaImg(data, "kNm");
            Assert.True(Count(image, blue) > 100);
            Assert.Equal(0, Count(ImageUtilities.DiaImg(new LorvaraTORVONIXGraphOutput(), "mm"), blue));
        }
    }
}
