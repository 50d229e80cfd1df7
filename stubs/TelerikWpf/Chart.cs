// Stand-in for Telerik UI for WPF ChartView (Telerik.Windows.Controls.ChartView, Telerik.Charting):
// the chart classes as plain data holders (no drawing); members called by 011_ControlsApp only.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace Telerik.Charting
{
    /// <summary>
    /// Chart, pivot and annotation classes here only hold the values assigned to them; nothing is
    /// drawn, measured or aggregated. TrackInfoUpdated, SeriesCreated, ActualVisibleRangeChanged
    /// and PlotAreaClipChanged are declared but never raised, whereas Telerik raises them as the
    /// chart updates.
    /// </summary>
    public enum AxisSmartLabelsMode { None, SmartStep, SmartStepAndRange }
    public enum AxisLabelFitMode { None, MultiLine, Rotate }
    public enum AxisHorizontalLocation { Left, Right }
    public struct RadRect { public double X, Y, Width, Height; public double Bottom => Y + Height; }
    public class DataPoint { public RadRect LayoutSlot { get; set; } }
    public class CategoricalDataPoint : DataPoint { public object Category { get; set; } public double? Value { get; set; } }
    public class RangeDataPoint : DataPoint { public object Category { get; set; } public double Low { get; set; } public double High { get; set; } }
}

namespace Telerik.Windows.Controls.ChartView
{
    using Telerik.Charting;

    public class Axis : Control { }
    public class CartesianAxis : Axis { public AxisHorizontalLocation HorizontalLocation { get; set; } }
    public class LinearAxis : CartesianAxis { public double Minimum { get; set; } public double Maximum { get; set; } public string LabelFormat { get; set; } }
    public class CategoricalAxis : CartesianAxis { public AxisSmartLabelsMode SmartLabelsMode { get; set; } public AxisLabelFitMode LabelFitMode { get; set; } }
    public class DateTimeRange { public DateTime Minimum { get; set; } public DateTime Maximum { get; set; } }
    public class DateTimeRangeChangedEventArgs : EventArgs { }
    public class DateTimeContinuousAxis : CartesianAxis
    {
        /// <summary>
        /// Both ranges start as default DateTime values and never follow the data, unlike Telerik,
        /// which computes them from the plotted points.
        /// </summary>
        public DateTimeRange ActualRange { get; set; } = new DateTimeRange();
        public DateTimeRange ActualVisibleRange { get; set; } = new DateTimeRange();
        public event EventHandler<DateTimeRangeChangedEventArgs> ActualVisibleRangeChanged;
    }

    public class ChartBehavior : DependencyObject { }
    public class DataPointInfo { public DataPoint DataPoint { get; set; } }
    public class ChartDataContext { public List<DataPointInfo> DataPointInfos { get; } = new List<DataPointInfo>(); }
    public class TrackBallInfoEventArgs : EventArgs { public ChartDataContext Context { get; set; } = new ChartDataContext(); public object Header { get; set; } }
    public class ChartTrackBallBehavior : ChartBehavior { public event EventHandler<TrackBallInfoEventArgs> TrackInfoUpdated; }

    public class PropertyNameDataPointBinding { public string PropertyName { get; set; } }
    public class ChartSeries : Control { public int ZIndex { get; set; } }
    public class CategoricalSeries : ChartSeries { public PropertyNameDataPointBinding CategoryBinding { get; set; } public PropertyNameDataPointBinding ValueBinding { get; set; } }
    public class LineSeries : CategoricalSeries { }
    public class AreaSeries : CategoricalSeries { }
    public class RangeBarSeries : ChartSeries { }
    public class ScatterPointSeries : ChartSeries { }
    public class ScatterLineSeries : ScatterPointSeries { }
    public class ScatterSplineSeries : ScatterLineSeries { }
    public class ScatterAreaSeries : ScatterLineSeries { }
    public class ChartSeriesCreatedEventArgs : EventArgs { public ChartSeries Series { get; set; } }
    public class ChartSeriesProvider : DependencyObject { public event EventHandler<ChartSeriesCreatedEventArgs> SeriesCreated; }

    public class ChartAnnotation : Control { }
    public class ChartAnnotationLabelDefinition { }
    public class CartesianStrokedAnnotation : ChartAnnotation { public ChartAnnotationLabelDefinition LabelDefinition { get; set; } }
    public class CartesianGridLineAnnotation : CartesianStrokedAnnotation { }
    public class CartesianPlotBandAnnotation : CartesianStrokedAnnotation { }
    public class ChartAnnotationDescriptor { }
    public class ChartAnnotationsProvider : DependencyObject { }
    public abstract class ChartAnnotationDescriptorSelector
    {
        public abstract ChartAnnotationDescriptor SelectDescriptor(ChartAnnotationsProvider provider, object context);
    }

}

namespace Telerik.Windows.Controls
{
    using Telerik.Charting;
    using Telerik.Windows.Controls.ChartView;

    public class RadCartesianChart : Control
    {
        public ObservableCollection<ChartBehavior> Behaviors { get; } = new ObservableCollection<ChartBehavior>();
        public CartesianAxis HorizontalAxis { get; set; }
        public CartesianAxis VerticalAxis { get; set; }
        public ChartAnnotationsProvider AnnotationsProvider { get; set; }
        public ChartSeriesProvider SeriesProvider { get; set; }
        public RadRect PlotAreaClip { get; set; }
        public event EventHandler PlotAreaClipChanged;
    }
}

namespace Telerik.Pivot.Core
{
    public enum PivotAxis { Columns, Rows }
    public enum SortOrder { Ascending, Descending, None }
    public class PropertyAggregateDescription { public string PropertyName { get; set; } public string StringFormat { get; set; } }
    public class PropertyGroupDescription { public string PropertyName { get; set; } public SortOrder SortOrder { get; set; } }
    /// <summary>
    /// ItemsSource is a real dependency property, but no grouping or aggregation is ever run over
    /// it.
    /// </summary>
    public class LocalDataSourceProvider : DependencyObject
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(System.Collections.IEnumerable), typeof(LocalDataSourceProvider));
        public System.Collections.IEnumerable ItemsSource { get => (System.Collections.IEnumerable)GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        public PivotAxis AggregatesPosition { get; set; }
        public Collection<PropertyAggregateDescription> AggregateDescriptions { get; } = new Collection<PropertyAggregateDescription>();
        public Collection<PropertyGroupDescription> RowGroupDescriptions { get; } = new Collection<PropertyGroupDescription>();
        public Collection<PropertyGroupDescription> ColumnGroupDescriptions { get; } = new Collection<PropertyGroupDescription>();
    }
}
