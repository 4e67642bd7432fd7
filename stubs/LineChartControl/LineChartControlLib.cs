// Stand-in for the LineChartControl WPF chart library (LineChartControl.LineChartControlLib):
// only the members TalveLio uses. Draws each series as a line inside the axis limits.
using System.Collections.ObjectModel;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace LineChartControl
{
    public class DataSeries
    {
        public PointCollection LineSeries { get; } = new PointCollection();
    }

    public class DataCollection
    {
        public ObservableCollection<DataSeries> DataList { get; } = new ObservableCollection<DataSeries>();
    }

    public class LineChartControlLib : FrameworkElement
    {
        public LineChartControlLib()
        {
            DataCollection.DataList.CollectionChanged += (s, e) => InvalidateVisual();
        }

        public DataCollection DataCollection { get; } = new DataCollection();
        public double Xmin { get; set; }
        public double Xmax { get; set; } = 1;
        public double Ymin { get; set; }
        public double Ymax { get; set; } = 1;
        public string YLabel { get; set; } = "";

        protected override void OnRender(DrawingContext dc)
        {
            double w = ActualWidth, h = ActualHeight;
            dc.DrawRectangle(Brushes.White, new Pen(Brushes.Gray, 1), new Rect(0, 0, w, h));
            if (DataCollection.DataList.Count == 0 || Xmax <= Xmin) return;
            double dy = Ymax > Ymin ? Ymax - Ymin : 1;
            Point Map(Point p) => new Point((p.X - Xmin) / (Xmax - Xmin) * w, h - (p.Y - Ymin) / dy * h);
            // The zero line is the axis of the diagram.
            dc.DrawLine(new Pen(Brushes.Black, 1), Map(new Point(Xmin, 0)), Map(new Point(Xmax, 0)));
            foreach (DataSeries series in DataCollection.DataList)
            {
                Pen pen = new Pen(Brushes.Blue, 1.5);
                for (int i = 1; i < series.LineSeries.Count; i++)
                    dc.DrawLine(pen, Map(series.LineSeries[i - 1]), Map(series.LineSeries[i]));
            }
            dc.DrawText(new FormattedText(YLabel, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, new Typeface("Segoe UI"), 11, Brushes.Black), new Point(2, 2));
        }
    }
}
