/*
 * Converts between text and Cabinet values. Text is parsed as a number into a cabinet with that
 * fixed value, using NumberFormat when it is set and double.TryParse otherwise. A cabinet is
 * written back either as its formatted fixed value or, when it is not fixed, as its picked
 * distribution name.
 */
using System;
using System.ComponentModel;
using Evdavik.Formatting;

namespace Evdavik.Distribution
{
	public class CabinetConverter : TypeConverter
	{
		public INumberConvertible<double> NumberFormat { get; set; }

		public CabinetConverter ()
		{
		}

		public override bool CanConvertFrom (ITypeDescriptorContext context, System.Type sourceType)
		{
			if (sourceType == typeof (string)) {
				return true;
			}
			if (sourceType == typeof (System.DBNull)) {
				return true;
			}
			return base.CanConvertFrom (context, sourceType);
		}

		public override object ConvertFrom (ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			if (value == null) {
				throw new System.ArgumentNullException ();
			}
			if (value is string) {
				double d = 0;

				if (NumberFormat == null) {
					if (double.TryParse ((string)value, out d)) {
						return new Cabinet () { FixedValue = d };
					}
				} else {
					if (NumberFormatExtension.TryParse (NumberFormat, (String)value, out d)) {
						return new Cabinet () { FixedValue = d };
					}
				}
			} else if (value is System.DBNull) {
				return new Cabinet ();
			} else if (value is Cabinet) {
				return value;
			}
			throw new System.InvalidCastException (string.Format ("Cannot convert from {0} to Cabinet", value.GetType ()));
		}

		/// <summary>
		/// Writes the parsed number into an existing cabinet instead of creating a new one. If
		/// parsing fails the target keeps its value, and values that are not strings are ignored.
		/// </summary>
		public void ConvertFromTo (ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Cabinet target)
		{
			if (value is string) {
				if (NumberFormat == null) {
					double d;
					if (double.TryParse (value as string, out d)) {
						target.FixedValue = d;
						return;
					}
				} else {
					try {
						target.FixedValue = NumberFormat.Parse (value as string);
					} catch {
					}
				}
			}
		}

		public override object ConvertTo (ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, System.Type destinationType)
		{
			if (destinationType == typeof (string)) {
				// Only a Cabinet is expected here. A fixed cabinet yields its number; any other
				// yields its Picked name.
				var c = (Cabinet)value;
				if (c.IsFix) {
					if (NumberFormat == null) {
						return c.FixedValue.ToString ();

					} else {
						return NumberFormat.Format (c.FixedValue);
					}
				} else {
					return c.Picked;
				}
			}
			return base.ConvertTo (context, culture, value, destinationType);
		}
	}
}
