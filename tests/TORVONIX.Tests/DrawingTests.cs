/*
 * Renders the input drawings and the report diagram to bitmaps and checks them by counting or
 * locating pixels of given colours. The checks do not compare whole images. Each drawing test
 * builds its model from Model() and changes one input. It then calls UpdateView and ToImage on the
 * graph control and measures the result, so the checks stay valid whatever the exact layout is.
 */
using System;
using System.Drawing;
using System.Linq;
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
    /// The input drawings and the report images. Controls need an X display, so these run under
    /// xvfb-run.
    /// </summary>
    public class DrawingTests
    {
        /// <summary>
        /// A new calculation from the defaults, with the few inputs the drawings are checked
        /// against set explicitly.
        /// </summary>
        private static LorvaraTORVONIXModelData Model()
        {
            // These values are set explicitly rather than left to the defaults, so the drawings
            // are checked against known inputs.
            var m = LorvaraTORVONIXModelFactory.CreateModel("Calculation 1", LorvaraTORVONIXCurVersion.TORVONIX, LorvaraTORVONIXLocale.UK, LorvaraTORVONIXDesignCode.Eurocode);
            m.ProfileData.Name = "MetFloor60";
            m.SlabData.Depth = 150;
            m.BarData.Diameter = LorvaraTORVONIXBarDiameter._12;
            m.BarData.AxisDistance = 30;
            m.ReinforcementData.ReinforcementType = LorvaraTORVONIXReinforcementType.Mesh;
            m.SpanData.SpanType = LorvaraTORVONIXSpanType.SINGLESPAN;
            m.SpanData.SpanLength1 = 6;
            // The continuity is set through Convert(0) rather than a named member.
            m.SlabData.Continuity = LorvaraTORVONIXSlabContinuity.Convert(0);
            return m;
        }

        /// <summary>
        /// Visits every pixel with GetPixel, so the cost grows with width times height. The cast
        /// needs the image to be a Bitmap, or it throws InvalidCastException.
        /// </summary>
        private static int Count(Image image, Func<Color, bool> match)
        {
            var bmp = (Bitmap)image;
            int n = 0;
            for (int x = 0; x < bmp.Width; x++)
                for (int y = 0; y < bmp.Height; y++)
                    if (match(bmp.GetPixel(x, y))) n++;
            return n;
        }

        [Fact]
        public void CrossSectionDrawsMeshOrFibreAsTheModelSays()
        {
            var graph = new LorvaraTORVONIXCrossSectionGraph { Width = 300, Height = 200 };
            var model = Model();
            // Opaque, strongly green pixels. The mesh drawing must have none and the fibre drawing
            // more than 50, so the colour alone tells the two apart.
            Func<Color, bool> green = c => c.A > 100 && c.G > 90 && c.R < 60 && c.B < 60;

            graph.UpdateView(model);
            Image meshImage = graph.ToImage();
            Assert.InRange(meshImage.Width, 400, 500);   // a 500-unit slab and its labels × 0.8
            Assert.Equal(0, Count(meshImage, green));

            model.ReinforcementData.ReinforcementType = LorvaraTORVONIXReinforcementType.Fibre;
            // The same graph is updated again, which shows that UpdateView replaces the earlier
            // drawing.
            graph.UpdateView(model);
            Assert.True(Count(graph.ToImage(), green) > 50);
        }

        [Fact]
        public void AddLoadsDrawsEachLoadWhereItsDistancesPutIt()
        {
            var model = Model();
            // Each load has its own pure colour, so its pixels can be found by exact ARGB match.
            model.AdditionalParallelLoads.Add(new LorvaraTORVONIXParallelLoad { Number = 1, Color = "#FF0000", Name = "a", StartDistance = 1000, EndDistance = 3000, Width = 600 });
            model.AdditionalParallelLoads.Add(new LorvaraTORVONIXParallelLoad { Number = 2, Color = "#0000FF", Name = "b", StartDistance = 4000, EndDistance = 4500, Width = 300 });
            model.AdditionalPointLoads.Add(new LorvaraTORVONIXPointLoad { Number = 1, Color = "#00FF00", Name = "c", Location = 5000, Length = 500, Width = 300 });
            var graph = new LorvaraTORVONIXAddLoadsGraph { Width = 350, Height = 250 };

            graph.UpdateView(model);
            var bmp = (Bitmap)graph.ToImage();
            // each box is centred where its distances put it: 2000, 4250 and 5000 mm along the span
            double[] centres = new[] { Color.Red, Color.Blue, Color.Lime }.Select(colour =>
                Enumerable.Range(0, bmp.Width).SelectMany(x => Enumerable.Range(0, bmp.Height)
                    .Where(y => bmp.GetPixel(x, y).ToArgb() == colour.ToArgb()).Select(y => (double)x)).Average()).ToArray();
            // The ratio cancels the drawing's scale and offset. (4250 − 2000) / (5000 − 2000) =
            // 2250 / 3000 = 0.75, which lies inside the 0.7 to 0.8 range.
            Assert.InRange((centres[1] - centres[0]) / (centres[2] - centres[0]), 0.7, 0.8);
        }

        [Fact]
        public void AddLoadsWithZeroSpanPaintsAndGivesAnImage()
        {
            var model = Model();
            // A zero span length must still paint and give an image; the loads are placed beyond
            // it on purpose.
            model.SpanData.SpanLength1 = 0;
            model.AdditionalParallelLoads.Add(new LorvaraTORVONIXParallelLoad { Number = 1, Color = "#FF0000", Name = "a", StartDistance = 1000, EndDistance = 3000, Width = 600 });
            model.AdditionalPointLoads.Add(new LorvaraTORVONIXPointLoad { Number = 1, Color = "#00FF00", Name = "c", Location = 5000, Length = 500, Width = 300 });
            var graph = new LorvaraTORVONIXAddLoadsGraph { Width = 350, Height = 250 };

            graph.UpdateView(model);
            // DrawToBitmap forces a full paint, so any exception thrown while painting a zero span
            // surfaces here.
            graph.DrawToBitmap(new Bitmap(350, 250), new Rectangle(0, 0, 350, 250));
            Assert.NotNull(graph.ToImage());
        }

        [Fact]
        public void GeneralArrangementDrawsThePropsTheModelHas()
        {
            var model = Model();
            var graph = new LorvaraTORVONIXGeneralArrangementGraph { Width = 500, Height = 150 };
            Func<Color, bool> dark = c => c.A > 100 && c.R < 90 && c.G < 90 && c.B < 90;
            var counts = new int[3];
            // DeckProppingNumber takes the values 0, 1 and 2 in turn, and the dark pixel count
            // must rise with each added prop.
            for (int props = 0; props < 3; props++)
            {
                model.SpanData.DeckProppingNumber = LorvaraTORVONIXDeckProppingNumber.Convert(props);
                graph.UpdateView(model);
                counts[props] = Count(graph.ToImage(), dark);
            }
            // The counts are passed as the message so a failure shows all three.
            Assert.True(counts[0] < counts[1] && counts[1] < counts[2], string.Join(",", counts));
        }

        [Fact]
        public void DiaImgDrawsTheDiagramAndCopesWithNoData()
        {
            var data = new LorvaraTORVONIXGraphOutput();
            // The points follow y = x(6 − x) for x from 0 to 6 in steps of 0.5. The curve is 0 at
            // both ends and peaks at 9 when x is 3.
            for (int i = 0; i <= 12; i++)
                data.Add(i * 0.5f, (float)(i * 0.5 * (6 - i * 0.5)));
            Func<Color, bool> blue = c => c.B > 200 && c.R < 60 && c.G < 60;

            Image image = ImageUtilities.DiaImg(data, "kNm");
            Assert.True(Count(image, blue) > 100);
            // With no data points, no blue pixels may be drawn, and the call must not throw.
            Assert.Equal(0, Count(ImageUtilities.DiaImg(new LorvaraTORVONIXGraphOutput(), "mm"), blue));
        }
    }
}
