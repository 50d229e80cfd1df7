using System;
using System.Drawing.Design;
using System.ComponentModel;
using System.Windows.Forms;

namespace Evdavik.Distribution
{
	/// <summary>
	/// conversion class to convert between Cabinet and string or similar values
	/// </summary>
	public class CabinetConverter : TypeConverter
	{
		/// <summary>
		/// With null, parsing and formatting use the plain double methods with the current culture.
		/// </summary>
		private teldarel.common.currency m_numberformat = null;
	
		/// <summary>
		/// the currency number format to be used when a double is converted to Cabient
		/// </summary>
		public teldarel.common.currency NumberFormat
		{
			get { return m_numberformat; }
			set { m_numberformat = value;}
		}

		/// <summary>
		/// Must be declared.
		/// </summary>
		public CabinetConverter() : base() {}
	
		/// <summary>
		/// reports that string and DBNull and herited can be converted to Cabinet
		/// </summary>
		/// <param name="context"></param>
		/// <param name="sourceType"></param>
		/// <returns></returns>
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			if (sourceType == typeof(string)) return true;
			if (sourceType == typeof(DBNull)) return true;
			return base.CanConvertFrom(context, sourceType);
		}
		/// <summary>
		/// performs the actual conversion
		/// </summary>
		/// <param name="context"></param>
		/// <param name="culture"></param>
		/// <param name="value"></param>
		/// <returns></returns>
		public override object ConvertFrom(ITypeDescriptorContext context ,System.Globalization.CultureInfo culture, object value)
		{
			// Strings that do not parse fall through to the InvalidCastException below, not to a
			// null result.
			if (value==null) throw new ArgumentNullException();
			if (value is string)
			{
				double d;
				if (m_numberformat == null)
				{
					if (double.TryParse((string)value, out d))
						return new Cabinet() { FixedValue = d };
				}
				else
				{
					if (m_numberformat.TryParse((string)value, out d))
						return new Cabinet() { FixedValue = d };
				}
			}
				else 
					if (value is DBNull)
						return new Cabinet();
					else
						if (value is Cabinet)
							return value;
			throw new InvalidCastException(string.Format("Cannot convert from {0} to Cabinet", value.GetType()));
		}
		/// <summary>
		/// converts the value to the given target is allowed
		/// </summary>
		/// <param name="context"></param>
		/// <param name="culture"></param>
		/// <param name="value"></param>
		/// <param name="target"></param>
		public void ConvertFromTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Cabinet target)
		{
			if (value is string)
			{
				double d;
				if (m_numberformat == null)
				{
					if (double.TryParse(value as string, out d))
					{ 
						target.FixedValue = d;
						return;
					}
				}
				else
				{
					if (m_numberformat.TryParse(value as string, out d))
					{
						target.FixedValue = d;
					}
				}
			}
		}
		/// <summary>
		/// called to convert the object to a string by the framework.
		/// </summary>
		/// <param name="context"></param>
		/// <param name="culture"></param>
		/// <param name="value"></param>
		/// <param name="destinationType"></param>
		/// <returns></returns>
		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType==typeof(string))
			{
				// Direct cast: any value that is not a Cabinet throws here, including a double.
				Cabinet c = (Cabinet)value;
				if (c.IsFix)
				{
					if (m_numberformat == null)
						return c.FixedValue.ToString();
					else
						return m_numberformat.format(c.FixedValue, teldarel.common.NumberFormatFlag.None);
				}
				else
				{
					// A non-fixed cabinet is shown by its Picked value, without currency
					// formatting.
					return c.Picked;
				}
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}
	}
}
