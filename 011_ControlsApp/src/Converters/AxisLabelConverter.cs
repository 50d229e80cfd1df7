/*
 * Builds axis label text from a date. In month mode it shows the abbreviated month, and adds the
 * year on a second line when the date's month equals the given first-element month. In any other
 * mode it shows only the year.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;

namespace ControlsApp.Converters
{
    public class AxisLabelConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            DateTime dateTime = (DateTime)values.FirstOrDefault();
            object XValueType = values[1];
            // An unset third value becomes 0, which never equals a month number, so no label gets
            // the year line.
            int FirstElementMonth = (values[2] != DependencyProperty.UnsetValue) ? (int)values[2] : 0;
            if (XValueType != null && XValueType.ToString() == "Month")
            {
                if (FirstElementMonth != 0 && dateTime.Month == FirstElementMonth)
                {
                    return string.Format("{0:MMM}" + Environment.NewLine + "{0:yyyy}", dateTime);
                }
                else
                {
                    return string.Format("{0:MMM}", dateTime);
                }
            }
            else
            {
                return string.Format("{0:yyyy}", dateTime);
            }
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
