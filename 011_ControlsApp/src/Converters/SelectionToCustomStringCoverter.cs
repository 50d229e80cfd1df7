/*
 * Turns a selection string into display text. When the last value is true, it returns the first
 * value as it is. Otherwise it keeps only the part before the first comma of each bracketed entry.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Data;

namespace ControlsApp.Converters
{
    public class SelectionToCustomStringCoverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if(values.Length == 0)
            {
                return null;
            }

            var Result = string.Empty;
            if ((bool)values.LastOrDefault())
            {
                Result = values[0].ToString();
            }
            else
            {
                // Example: "[Jan,1][Feb,2]" splits into "Jan,1" and "Feb,2", keeps "Jan" and
                // "Feb", and joins them as "Jan,Feb".
                var Items = ((string)values[0]).Split('[', ']').Where(x => x != string.Empty).Select(x => x.Split(',')[0]).ToArray();
                Result = string.Join(",", Items.Where(x => x != string.Empty));
            }
            return Result; 
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
