/*
 * Describes one style: its name, value type, optional XML name, default and optional special
 * converter. StyleClass builds these from marked properties and uses them for defaults and for
 * turning values into XML text and back.
 */
using System;
using System.Drawing.Imaging;
namespace Evdavik.Styles
{
	public class StyleType
	{
		internal string name;
		internal string internalxmlname;
		internal Type type;
		internal Style style;
		internal StyleConverter special;
		private object defaultValue;
		internal StyleType(string name, Style style, Type type, object defaultValue)
		{
			this.name = name;
			this.type = type;
			this.style = style;
			special = null;
			this.defaultValue = defaultValue;
		}
		internal StyleType(string name, Style style, Type type, object defaultValue, StyleConverter converter)
		{
			this.name = name;
			this.type = type;
			this.style = style;
			special = converter;
			this.defaultValue = defaultValue;
		}
		internal string xmlname
		{
			get
			{
				if (String.IsNullOrEmpty(internalxmlname))
					return name;
				return internalxmlname;
			}
		}
		internal StyleConverter GetConverter
		{
			get
			{
				// Without a special converter, each access builds a new GenericConverter over the
				// type's TypeDescriptor converter.
				if (special != null)
					return special;
				return new GenericConverter(System.ComponentModel.TypeDescriptor.GetConverter(type), type);
			}
		}
		/// <summary>
		/// Default value for style
		/// </summary>
		/// <returns>default object or null</returns>
		public object DefaultValue
		{
			get
			{
				if (defaultValue != null)
					return defaultValue;
				// Without an explicit default, value types get their zero value, such as 0 for int
				// or false for bool, and reference types get null.
				if (type.IsValueType)
					return Activator.CreateInstance(type);
				return null;
			}
		}
		public static StyleType StringStyleType(string name, Style style)
		{
			// String styles use the pass-through converter, which rejects non-string values when
			// saving.
			return new StyleType(name, style, typeof(string), null) { special = new StringConverter() };
		}
	}
}
