/*
 * Draws a ball chart for a chosen year with one point for each financing mix from 1 to 5, each
 * compared against mix 0. MixPoints computes a mix's point, SetData places it as a row with its
 * own color, and SetLegende builds the matching legend, whose ball cells follow the same color
 * numbering.
 */
using norlebex.Divers;
using norlebex.Risikofaktor;
using Evdavik;
using static Evdavik.Central;
using Evdavik.Destiny;
using Evdavik.DropZone;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
// using Evdavik.Excel;
using Evdavik.Render;
using Evdavik.Services;
using Evdavik.Sim;
// using Evdavik.SimBody;
using Evdavik.TimeSeries;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace norlebex.KreditSpiegel
{
    public class WirkungsChart : ChartDef
    {
        /// <summary>
        /// x is the change in mean net income against mix 0, divided by this mix's mean financial
        /// result; y does the same using the quantile at the cockpit level. E.g. means of 120 and
        /// 100 with a financial result of 40 give x = 0.5. A missing result yields a single NaN
        /// point.
        /// </summary>
        private PointF[] MixPoints(Findings data, int mix, int jahr)
        {
            Result result = data.Result["Jahresueberschuss", jahr, mix];
            Result resultK0 = data.Result["Jahresueberschuss", jahr, 0];
            Result zinswirkung = data.Result["finanzergebnis", jahr, mix];

            if (result == null | resultK0 == null | zinswirkung == null)
                return new PointF[] { new PointF(float.NaN, float.NaN) };

            double niveauScale = Evdavik.Services._Framework.NiveausRequested(Evdavik.Central.Instance)["cockpit"];

            return new PointF[] { new PointF(
                (float)((result.mw-resultK0.mw)/zinswirkung.mw),
                (float)((result.Quantilwert(niveauScale)-resultK0.Quantilwert(niveauScale))/zinswirkung.mw))};
        }

        public void SetData(PointF[] data, int index = 0)
        {
            if (data != null)
            {
                // index may equal RowCount to append a row, and any larger index throws. The color
                // is taken at index + 1, matching BallCell(i + 1) in the legend.
                if (index > this.RowCount)
                    throw (new System.IndexOutOfRangeException("LineChart.SetData"));

                if (index == this.RowCount)
                    this.AddRow(new BallChartRow());

                BallChartRow line = (BallChartRow)this[index];
                line.Length = data.Length;
                line.ball = new Ball(ControlPaint.Light(RenderLineChart.colors[index + 1].Color), RenderLineChart.colors[index + 1].Color);

                XAxis.ticklabels.Clear();

                for (int i = 0; i < data.Length; i++)
                    line[i] = data[i];

                ScaleYAxis();

                ScaleXAxis();
            }
        }

        public void SetData(Findings sim, int year)
        {
            for (int i = 1; i <= 5; i++)
            {
                PointF[] mix = MixPoints(sim, i, year);
                SetData(mix, i-1);
            }

            this.ScaleYAxis();
            this.ScaleXAxis();

            this.SetLegende(new string[] { "Mix 1", "Mix 2", "Mix 3", "Mix 4", "Mix 5" });


            // Each row's SetData call clears the tick labels, so they are rebuilt once here from
            // the final axis range, in majortick steps.
            XAxis.ticklabels.Clear();

            for (double d = XAxis.minvalue; d <= XAxis.maxvalue; d += XAxis.majortick)
            {
                XAxis.ticklabels.Add(d, XAxis.numberformat.Format(d, false));
            }
        }

        public void SetLegende(string[] items)
        {
            base.Legende.Table = new TableDef();

            int i = 0;
            for (i = 0; i < items.Length; i++)
            {
                string item = items[i];
                TableRow line = base.Legende.Table.AddRow();
                line.AddCell(new BallCell(i + 1));
                line.AddCell(item, false);
            }

            base.Legende.Table.CellPadding = 2;
            base.Legende.Table.BoxFrame = System.Drawing.Pens.DarkGray;
        }
    }
}
