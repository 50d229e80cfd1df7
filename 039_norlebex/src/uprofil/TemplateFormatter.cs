/*
 * Format provider that carries the year, template and currency read by LabelFormatter's "V" code.
 */
using System;

using Evdavik.Aggr;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Properties;
using teldarel.common;

namespace norlebex.uprofil
{
	public class TemplateFormatter : IFormatProvider
	{
		public LabelFormatter cf;
		public PropertyProvider year;
		public PropertyTemplate tmpl;
		public INumberConvertible<double> currency;

		public TemplateFormatter ()
		{
			cf = new LabelFormatter ();
		}

		#region IFormatProvider Members

		/// <summary>
		/// Ignores formatType and returns the one LabelFormatter created in the constructor.
		/// </summary>
		public object GetFormat (Type formatType)
		{
			return cf;
		}

		#endregion
	}
}
