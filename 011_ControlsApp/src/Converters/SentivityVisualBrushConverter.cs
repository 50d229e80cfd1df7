/*
 * Picks a color for a named sensitivity series. The first series whose Style equals the second
 * value's text supplies the Color of its first chart item. Black is the fallback when nothing
 * matches.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using ControlsApp.Models;

namespace ControlsApp.Converters
{
    public class SentivityVisualBrushConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            var ChartItems = (System.Collections.ObjectModel.ObservableCollection<SensitivityAnalysisSeriesDto>)values.FirstOrDefault();
            if (ChartItems != null)
            {
                var Item = ChartItems.Where(x => x.Style == values[1].ToString()).FirstOrDefault();
                if(Item!=null)
                {
                    // A matching series with no chart items yields null here, not the black
                    // fallback.
                    return Item.ChartItems.FirstOrDefault()?.Color;
                }
            }
            return new SolidColorBrush(Colors.Black);
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            return null;
        }
    }
}
