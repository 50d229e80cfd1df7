using System.Drawing;
using System.Windows.Forms;
using Evdavik.Elements.Chart;
using Evdavik.Formatting;

namespace Evdavik.Render
{
    /// <summary>
    /// Line chart statement: one line per data row, drawn with the shared palette
    /// <see cref="colors"/> (also used by LineCell for legend samples).
    /// </summary>
    public class RenderLineChart : ChartRenderInfo
    {
        public static Pen[] colors = { Pens.DarkBlue, Pens.Red, Pens.Green, Pens.Orange, Pens.Purple, Pens.Brown, Pens.Teal, Pens.Gray };

        /// <summary>The title is shown only when printing.</summary>
        public RenderLineChart(string title, string yaxis, INumberFormat<double> format, bool printing)
        {
            chart = new ChartDef();
            if (printing) chart.titel.Text = title;
            chart.YAxis.Titel.Text = yaxis;
            if (format != null) chart.YAxis.numberformat = format;
        }

        /// <summary>The row SetData adds (a line; 085 RenderLineChartWachstum draws steps).</summary>
        public virtual ChartRow CreateRow() => new LineChartRow();

        /// <summary>Sets the points (label and y value) of row n, adding empty rows up to it.</summary>
        public void SetData(DataPoint[] points, int row)
        {
            while (chart.RowCount <= row)
            {
                var r = CreateRow();
                if (r is LineChartRow l) l.pen = colors[chart.RowCount % colors.Length];
                chart.AddRow(r);
            }
            // Points stand at x = 0, 1, 2, ... under their labels.
            chart.XAxis.ticklabels.Clear();
            for (int i = 0; i < points.Length; i++)
            {
                points[i].xvalue = i;
                chart.XAxis.ticklabels.Add(i, points[i].label);
            }
            chart[row].points = points;
            chart.ScaleXAxis();
            chart.ScaleYAxis();
        }
    }

    public static class ScreenGenerator
    {
        /// <summary>Picture of a control as shown on screen; null for a control without size.</summary>
        public static Bitmap PaintToImage(Control ctrl)
        {
            if (ctrl.Width <= 0 || ctrl.Height <= 0) return null;
            var bmp = new Bitmap(ctrl.Width, ctrl.Height);
            ctrl.DrawToBitmap(bmp, new Rectangle(Point.Empty, ctrl.Size));
            return bmp;
        }
    }
}
