/*
 * Draws a chart data point as a bar that reaches from the point's vertical position down to the
 * bottom of the chart's plot area clip, filled with the brush held in ColorValue. Setting Chart
 * moves the PlotAreaClipChanged subscription from the old chart to the new one. Each clip change
 * then resizes the bar. The DataContext must be a DataPoint.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Telerik.Charting;
using Telerik.Windows.Controls;

namespace ControlsApp.UserControls
{
    /// <summary>
    /// Interaction logic for ScatterBarVisual.xaml
    /// </summary>
    public partial class ScatterBarVisual : UserControl
    {
        /// <summary>
        /// The change callback rewires clip events whenever a different chart is assigned.
        /// </summary>
        public static readonly DependencyProperty ChartProperty = DependencyProperty.Register("Chart", typeof(RadCartesianChart), typeof(ScatterBarVisual), new PropertyMetadata(null, ChartChanged));
        /// <summary>
        /// The value is cast to Brush in UpdateVisualHeight, so a non-brush value throws there.
        /// </summary>
        private static readonly DependencyProperty ColorValueProperty = DependencyProperty.Register("ColorValue", typeof(object), typeof(ScatterBarVisual), new PropertyMetadata(null));

        public ScatterBarVisual()
        {
            InitializeComponent();
        }

        public RadCartesianChart Chart
        {
            get { return (RadCartesianChart)GetValue(ChartProperty); }
            set { SetValue(ChartProperty, value); }
        }

        public object ColorValue
        {
            get { return GetValue(ColorValueProperty); }
            set { SetValue(ColorValueProperty, value); }
        }

        private static void ChartChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ScatterBarVisual scatterBarVisual = (ScatterBarVisual)d;
            // Detaching from the old chart stops it from resizing this visual after a swap.
            if (e.OldValue != null)
            {
                scatterBarVisual.UnsubscribeFromChartEvents((RadCartesianChart)e.OldValue);
            }

            if (e.NewValue != null)
            {
                // Sizing right away gives the bar a height before the first clip change arrives.
                scatterBarVisual.UpdateVisualHeight();
                scatterBarVisual.SubscribeToChartEvents((RadCartesianChart)e.NewValue);
            }
        }

        private void UnsubscribeFromChartEvents(RadCartesianChart chart)
        {
            chart.PlotAreaClipChanged -= ChartPlotAreaClipChanged;
        }

        private void SubscribeToChartEvents(RadCartesianChart chart)
        {
            chart.PlotAreaClipChanged += ChartPlotAreaClipChanged;
        }

        private void ChartPlotAreaClipChanged(object sender, System.EventArgs e)
        {
            UpdateVisualHeight();
        }
        private void UpdateVisualHeight()
        {
            if (Chart != null)
            {
                // A DataContext that is not a DataPoint makes this cast throw.
                DataPoint chartNode = (DataPoint)DataContext;

                // Example: a clip bottom of 300 and a slot Y of 120 give a height of 180.
                double result = Chart.PlotAreaClip.Bottom - chartNode.LayoutSlot.Y;

                if (result > 0)
                {
                    visual.Height = result;
                }
                else
                {
                    // A point at or below the bottom, such as Y 350 with bottom 300, gets the full
                    // clip bottom of 300 as its height.
                    visual.Height = Chart.PlotAreaClip.Bottom;
                }
                visual.Fill = (Brush)ColorValue;
            }
        }
    }
}
