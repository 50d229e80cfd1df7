/*
 * Helpers for histogram bar charts: one shared category axis, and a routine that pads each range
 * bar series so it has a bar for every distinct value. Padding adds zero-value items for missing
 * categories, then replaces the series' items with a copy sorted by category.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.Windows.Controls.ChartView;

namespace ControlsApp.Helpers
{
    public static class BarCategoricalAxis
    {
        /// <summary>
        /// getCategoricalAxis hands out this single static axis and reapplies the same label
        /// settings on each call.
        /// </summary>
        public static CategoricalAxis categoricalAxis = new CategoricalAxis();
        public static CategoricalAxis getCategoricalAxis()
        {
            categoricalAxis.SmartLabelsMode = Telerik.Charting.AxisSmartLabelsMode.SmartStep;
            categoricalAxis.LabelFitMode = Telerik.Charting.AxisLabelFitMode.MultiLine;
            return categoricalAxis;
        }

        public static void updateSeries(System.Collections.ObjectModel.ObservableCollection<Models.HistogramSeriesDto> histogramSeries, List<double> histogramItems)
        {
            HashSet<double> allDistinctNumbersHashSet = new HashSet<double>(histogramItems.Select(x => x));

            foreach (var series in histogramSeries)
            {
                if(series.Type == typeof(RangeBarSeries))
                {
                    // Example: values 1, 2, 3 and series categories 1 and 3 give a missing set of
                    // just 2, which is added with Value 0. The sorted result is 1, 2, 3.
                    var missingItems = allDistinctNumbersHashSet.Where(x => series.ChartItems.OrderBy(f => f.Category).Any(list => list.Category == x) == false).Select(f => f);
                    if (missingItems!=null && missingItems.Any())
                    {
                        foreach (var item in missingItems)
                        {
                            series.ChartItems.Add(new Models.HistogramChartItem()
                            {
                                Category = item,
                                Value = 0
                            });
                        }
                        series.ChartItems = new System.Collections.ObjectModel.ObservableCollection<Models.HistogramChartItem>(series.ChartItems.OrderBy(f => f.Category));
                    }
                }
            }
        }
    }
}
