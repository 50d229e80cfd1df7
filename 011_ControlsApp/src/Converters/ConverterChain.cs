/*
 * Runs a list of value converters as one. Convert passes the value through each converter in list
 * order, and ConvertBack passes it through each converter's ConvertBack in reverse order. An empty
 * list returns the value unchanged.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Data;

namespace ControlsApp.Converters
{
    using System.Windows;
    using System.Windows.Markup;

    /// <summary>
    /// Converters declared as children of the element in XAML are added to Converters.
    /// </summary>
    [ContentProperty("Converters")]
    [ContentWrapper(typeof(ValueConverterCollection))]
    public class ConverterChain : IValueConverter
    {
        private readonly ValueConverterCollection _converters = new ValueConverterCollection();

        public ValueConverterCollection Converters { get { return _converters; } }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Example: with converters A then B, the result is B.Convert(A.Convert(value)).
            return Converters.Aggregate(value, (current, converter) => converter.Convert(current, targetType, parameter, culture));
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Converters.Reverse().Aggregate(value, (current, converter) => converter.ConvertBack(current, targetType, parameter, culture));
        }
    }

    public sealed class ValueConverterCollection : System.Collections.ObjectModel.Collection<IValueConverter>
    {
    }
}
