using System;
using System.Windows;
using LineChartControl;
using TORVONIXAnalysisOutput;

namespace TalveLio
{
    public static class ImageUtilities
    {
        /// <summary>
        /// Replaces the chart's series by the diagram; the value axis always includes zero, so the
        /// span line is drawn.
        /// </summary>
        public static void UpdateOutputCharts(LineChartControlLib chart, LorvaraTORVONIXGraphOutput data, string unit)
        {
            chart.DataCollection.DataList.Clear();
            DataSeries series = new DataSeries();
            for (int i = 0; i < data.Xi.Count; i++)
                series.LineSeries.Add(new Point(data.Xi[i], data.Yi[i]));
            chart.Xmin = data.MinX;
            chart.Xmax = data.MaxX;
            chart.Ymin = Math.Min(0, data.MinY);
            chart.Ymax = Math.Max(0, data.MaxY);
            chart.YLabel = unit;
            chart.DataCollection.DataList.Add(series);
        }
    }
}
