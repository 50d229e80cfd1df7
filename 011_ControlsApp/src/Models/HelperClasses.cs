/*
 * Holds the plain data shapes behind the histogram, range-compare, sensitivity and trend charts:
 * series descriptions, chart points, annotation markers, flat pivot rows and settings objects.
 * Each settings object holds positions whose lists carry selectable options, and each series class
 * pairs an ObservableCollection of points with a System.Type naming the chart series class to use.
 * Apart from the attribute, no class holds logic or implements INotifyPropertyChanged. Adding to
 * or removing from the ObservableCollection properties raises change notifications, but assigning
 * a new property value does not.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Media;
using Evdavik.Framework.Simulation;
using SimBuisnessLayer;
using System.ComponentModel;
using Telerik.Windows.Controls.ChartView;
using Evdavik.Formatting;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.DiagramUI;
using SimBuisnessLayer.RangeCompare.Dto;
using System.Net.NetworkInformation;
using System.Windows.Annotations;
using Evdavik.Framework;
using Telerik.Windows.Controls.ChartView.Axes.CartesianAxis;
using System.Collections;

namespace ControlsApp.Models
{
    /// <summary>
    /// Can be applied only at assembly level.
    /// </summary>
    [AttributeUsage(AttributeTargets.Assembly)]
    public class ForceAssemblyReference : Attribute
    {
        /// <summary>
        /// Each type is handed to an empty lambda, so the constructor does nothing beyond
        /// enumerating the array. A null array makes the foreach throw a NullReferenceException.
        /// </summary>
        public ForceAssemblyReference(Type[] forcedType)
        {
            Action<Type> load = arg => { };
            foreach (var type in forcedType)
                load(type);
        }
    }

    /// <summary>
    /// A flat result row: text keys for alternative, periodicity, position, result type and period,
    /// with one numeric value.
    /// </summary>
    public class FindingsDataDto
    {
        public string Alternative { get; set; }  // Alternative
        public string Periodicity { get; set; } // Periodicity
        public string Position { get; set; } // Position
        public string ResultArt { get; set; } // Result Art
        public string Period { get; set; } // Period
        public double Value { get; set; } // Value
    }

    /// <summary>
    /// Describes one histogram series. Type carries the series class as data, and Color, axes and
    /// the scale-break flag are passed along with the points.
    /// </summary>
    public class HistogramSeriesDto
    {
        public string Name { get; set; }
        public string Alternativ { get; set; }
        public bool IsYearly { get; set; }
        public Type Type { get; set; }
        public ObservableCollection<HistogramChartItem> ChartItems { get; set; }
        public SolidColorBrush Color { get; set; }
        public string ResultPosition { get; set; }
        public string SeriesIcon { get; set; }
        public Axis VerticalAxis { get; set; }
        public Axis HorizontalAxis { get; set; }
        public bool IsScaleBreak { get; set; }
        public string Cumulative { get; set; }
    }

    /// <summary>
    /// One bar: Category is a numeric x value, and lowerLimit/upperLimit bound its bin. Nothing
    /// here checks that lowerLimit is below upperLimit.
    /// </summary>
    public class HistogramChartItem
    {
        public double Category { get; set; }
        public double Value { get; set; }
        public SolidColorBrush Color { get; set; }
        public double lowerLimit { get; set; }
        public double upperLimit { get; set; }
    }

    public class HistogramAnnotations
    {
        /// <summary>
        /// Defaults to CartesianGridLineAnnotation, so an annotation created without setting Type
        /// is treated as a grid line at Value; LowValue and HighValue describe a band instead.
        /// </summary>
        public Type Type { get; set; } = typeof(CartesianGridLineAnnotation);
        public double Value { get; set; }
        public string Label { get; set; }
        public double LowValue { get; set; }
        public double HighValue { get; set; }
        public SolidColorBrush Color { get; set; }
        public int VerticalOffset { get; set; }
    }

    /// <summary>
    /// Pivot row for histogram data; the limits are strings here, while HistogramChartItem holds
    /// them as doubles.
    /// </summary>
    public class HistogramPivotItem
    {
        public string Alternativ { get; set; }
        public string Periodicity { get; set; }
        public string Date { get; set; }
        public string Position { get; set; } // Position
        public string ResultArt { get; set; } // Result Art
        public string UpperLimit { get; set; } // Upper Limit
        public string LowerLimit { get; set; } // Lower Limit
        public double Value { get; set; } // Value
    }

    public class HistogramSettings
    {
        public string Name { get; set; }
        public double Transparenz { get; set; }
        /// <summary>
        /// Pairs a display string with the series type it selects.
        /// </summary>
        public KeyValuePair<string, Type> HistogramType { get; set; }
        /// <summary>
        /// Starts as an empty list so callers can Add without a null check, unlike the lists in
        /// HistogramPosition, which stay null until assigned.
        /// </summary>
        public List<HistogramPosition> Positions { get; set; } = new List<HistogramPosition>();
    }

    public class HistogramPosition
    {
        public KeyValuePair<string, string> Ergebnis { get; set; }
        public List<ResultArtListDto> ResultArt { get; set; }
        public List<KeyValuePair<string, string>> Periodicity { get; set; }
        public List<KeyValuePair<string, int>> Months { get; set; }
        public List<KeyValuePair<string, int>> Years { get; set; }
        public List<Alternatives> Alternative { get; set; }
        public List<KeyValuePair<string, string>> Histograms { get; set; }
    }

    /// <summary>
    /// Public fields with no link between them: Current starts at 0, Definitions starts null, and
    /// nothing keeps Current inside the list's range.
    /// </summary>
    public class PropertySet<T>
    {
        public int Current;
        public List<T> Definitions;
    }

    /// <summary>
    /// Places a text label at a date on the horizontal axis and a value on the given vertical axis.
    /// </summary>
    public class RangeCompareCustomAnnotations
    {
        public DateTime HorizontalValue { get; set; }
        public Double VerticalValue { get; set; }
        public string Content { get; set; }
        public CartesianAxis VerticalAxis { get; set; }
    }

    public class RangeCompareSeriesDto
    {
        public string Alternativ { get; set; }
        public bool IsYearly { get; set; }
        public Type Type { get; set; }
        public string DashArray { get; set; }
        public double StrokeThickness { get; set; }
        public string Code { get; set; } /*id of code Konfig.Value.Code*/
        public ObservableCollection<RangeCompareChartItem> ChartItems { get; set; }
        public SolidColorBrush Color { get; set; }
        public string ResultPosition { get; set; }
        public bool ShowLegend { get; set; }
        public string SeriesIcon { get; set; }
        /// <summary>
        /// Format used for the value labels of this series.
        /// </summary>
        public INumberFormat<double> LabelFormat { get; set; }
        public DataTemplate pointTemplate { get; set; }
        /// <summary>
        /// seriesMax and seriesMin are plain stored numbers that default to 0; nothing in this
        /// class computes them from ChartItems.
        /// </summary>
        public double seriesMax { get; set; }
        public double seriesMin { get; set; }
        public CartesianAxis VerticalAxis { get; set; }
        public double Quantile { get; set; }
    }

    /// <summary>
    /// One point with a band around it: Value is the line, and LowValue and HighValue are the range
    /// limits. Their order is not enforced.
    /// </summary>
    public class RangeCompareChartItem
    {
        public DateTime Date { get; set; }
        public double Value { get; set; }
        public double HighValue { get; set; }
        public double LowValue { get; set; }
    }

    public class RangePivotItem
    {
        public string Alternativ { get; set; }
        public string Periodicity { get; set; }
        public string Position { get; set; } // Position
        public string ResultArt { get; set; } // Result Art
        public string Date { get; set; }
        public double Value { get; set; } // Value
    }

    public class RangeSettings
    {
        public string Name { get; set; }
        public double Transparenz { get; set; }
        /// <summary>
        /// Empty at creation, as in HistogramSettings, so positions can be appended at once.
        /// </summary>
        public List<RangePosition> Positions { get; set; } = new List<RangePosition>();
    }
    /// <summary>
    /// Same selection lists as HistogramPosition, without months, years and histogram choices; all
    /// of them start null.
    /// </summary>
    public class RangePosition
    {
        public KeyValuePair<string, string> Ergebnis { get; set; }
        public List<ResultArtListDto> ResultArt { get; set; }
        public List<KeyValuePair<string, string>> Periodicity { get; set; }
        public List<Alternatives> Alternative { get; set; }
    }

    public class SensitivityAnalysisSeriesDto
    {
        public ObservableCollection<SensitivityChartItem> ChartItems { get; set; }
        public string ResultPosition { get; set; }
        public string SeriesIcon { get; set; }
        /// <summary>
        /// The series class to create, carried as data as in the other series descriptions.
        /// </summary>
        public Type Type { get; set; }
        public string Style { get; set; }
    }

    public class SensitivityChartItem
    {
        public string Category { get; set; }
        public double Value { get; set; }
        public SolidColorBrush Color { get; set; }
    }

    public class SensitivityPivotItem
    {
        public string ResultPosition { get; set; } // Position
        public string Category { get; set; }
        public double Value { get; set; } // Value
    }

    public class SensitivitySettings
    {
        public string Name { get; set; }
        /// <summary>
        /// Month choices as label/number pairs; null until assigned.
        /// </summary>
        public List<KeyValuePair<string, int>> Months { get; set; }
    }

    public class TrendChartDto
    {
        public IDisplayPosition Position { get; set; }
        public ObservableCollection<KeyValuePair<string, string>> Periods { get; set; }
        public ObservableCollection<Alternatives> Alternatives { get; set; }
        /// <summary>
        /// The flag and Composite are set separately, and nothing here keeps them consistent.
        /// </summary>
        public bool isCompositePosition { get; set; }
        public CompositePosition Composite { get; set; }
    }

    public class TrendChartSeriesDto
    {
        public Type Type { get; set; }
        public SolidColorBrush Color { get; set; }
        public ObservableCollection<TrendChartItem> ChartItems { get; set; }
        public string ResultPosition { get; set; }
        public string SeriesIcon { get; set; }
        public DataTemplate pointTemplate { get; set; }
        public bool isCompositePosition { get; set; }
    }

    public class TrendChartItem
    {
        public DateTime Date { get; set; }
        public double Value { get; set; }
    }

    /// <summary>
    /// A date span, used as the low and high ends of a band.
    /// </summary>
    public class TrendChartAnnotations
    {
        public DateTime LowValue { get; set; }
        public DateTime HighValue { get; set; }
    }

    public class TrendSettings
    {
        public string Name { get; set; }
        public List<KeyValuePair<string, string>> Periodicity { get; set; }
        public List<Alternatives> Alternative { get; set; }
        public bool CompositePositions { get; set; }
        public IList<IDisplayPosition> Positions { get; set; }
        /// <summary>
        /// Starts as an empty list, while Positions and the other lists stay null until assigned.
        /// </summary>
        public List<ViewModel.TrendSingleViewModel> TrendCharts { get; set; } = new List<ViewModel.TrendSingleViewModel>();
    }
}
