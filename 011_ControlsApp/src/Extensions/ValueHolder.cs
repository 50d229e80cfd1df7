/*
 * A Freezable that holds one string Value. Because it is a Freezable, it can be declared in XAML
 * resources and still receive bindings.
 */
using System.Windows;

namespace ControlsApp.Extensions
{
    public class ValueHolder : Freezable
    {
        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register("Value", typeof(string), typeof(ValueHolder));

        public string Value
        {
            get { return (string)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        /// <summary>
        /// Freezable requires this factory to make copies.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new ValueHolder();
        }
    }
}
