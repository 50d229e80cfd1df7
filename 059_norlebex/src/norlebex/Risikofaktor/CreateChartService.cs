/*
 * Renders a risk factor's simulated data as a chart image without showing it on screen. The
 * constructor builds one hidden Chart and gives it a single series through RangeChartFormatter.
 * SetData passes the factor's Sim to the formatter, and GetImage draws the chart's current state
 * to a bitmap. Call SetData before GetImage, or use the overload that does both.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
    public class CreateChartService
    {
        RangeChartFormatter m_cf;
        Chart m_chart;

        public CreateChartService()
        {
            ChartArea ca1 = new ChartArea();

            m_chart = new Chart();
            m_chart.ChartAreas.Add(ca1);
            m_chart.Name = "chart1";
            m_chart.Size = new Size(300, 144);
            m_chart.TabIndex = 9;
            m_chart.Text = "chart1";

            m_cf = new RangeChartFormatter();

            m_cf.Axis(m_chart.ChartAreas[0]);
            m_chart.ChartAreas[0].AxisY.LabelStyle.Format = "#,##0.###";
            // The series is created only once, here. Every later SetData goes through the same
            // formatter and chart, so each image shows the factor passed most recently.
            m_cf.CreateSeries(m_chart, FormRFProcess.T, System.Drawing.Color.Blue, false, 0.95, 0.99, System.DateTime.Now);
        }

        public void SetData(Evdavik.TimeSeries.Risikofaktor faktor)
        {
            m_cf.UpdateData(m_chart, faktor.Sim);
        }

        public Image GetImage()
        {
            MemoryStream stream = new MemoryStream();
            m_chart.SaveImage(stream, System.Drawing.Imaging.ImageFormat.Bmp);
            // SaveImage leaves the stream at its end. Without rewinding, Image.FromStream would
            // start reading there and find no image data. The stream is left open because an Image
            // loaded from a stream needs that stream for as long as it lives.
            stream.Seek(0, SeekOrigin.Begin);
            return Image.FromStream(stream);
        }

        public Image GetImage(Evdavik.TimeSeries.Risikofaktor faktor)
        {
            SetData(faktor);
            return GetImage();
        }
    }
}
