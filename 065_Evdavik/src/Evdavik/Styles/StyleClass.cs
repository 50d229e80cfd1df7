/*
 * Serves style classes whose styles are public properties marked with StyleAttribute. Reflection
 * over those properties supplies the style names, types, XML names and defaults from
 * DefaultValueAttribute. otherElements moves the base dictionary through XmlSerializer as loose
 * XML elements, each written as text by its style type's converter. Elements with unknown names
 * are dropped on load. A value that fails to parse is reported and stored as null, with its flags
 * still kept.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using Evdavik.Services;
namespace Evdavik.Styles
{
	/// <summary>
	/// Basis Klasse für fixe Style Klassen.
	/// Verwendung:
	/// 1) von dieser Klasse ableiten
	/// 2) für jeden fixen Stil ein Property der gewünschten Art definieren und mit dem Attribut StyleAttribute versehen
	/// </summary>
	public abstract class StyleClass : BaseStyleClass
	{
		#region overrides
		/// <summary>
		/// An unknown style name throws instead of returning null.
		/// </summary>
		protected override object GetDefaultValue(Style s)
		{
			StyleType st = GetStyleType(s);
			if (st == null)
				throw new ArgumentException(string.Format("Style '{0}' undefined", s.key));
			return st.DefaultValue;
		}
		#endregion
		#region methods
		protected virtual StyleType GetStyleType(Style s)
		{
			// Matches property names case-insensitively; reflection runs again on every call.
			return GetStyleTypes().FirstOrDefault(st => String.Equals(st.name, s.key, StringComparison.OrdinalIgnoreCase));
		}
		#endregion
		#region internal
		protected IEnumerable<Style> GetStyles()
		{
			PropertyInfo[] properties = GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance);

			foreach (PropertyInfo p in properties)
			{

				if (p.GetCustomAttributes(typeof(StyleAttribute),true).Length == 0)
					continue;
				// Yields one Style per marked public instance property, named after that property.
				yield return new Style { key = p.Name };
			}

		}
		protected IEnumerable<StyleType> GetStyleTypes()
		{
			PropertyInfo[] properties = GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance);

			foreach (PropertyInfo p in properties)
			{
				var sat = p.GetCustomAttributes(typeof(StyleAttribute), true);
				if (sat.Length == 0)
					continue;
				// Without a DefaultValueAttribute the default stays null, and
				// StyleType.DefaultValue then gives value types their zero value.
				var dva = p.GetCustomAttributes(typeof(System.ComponentModel.DefaultValueAttribute), true);
				object _default = null;
				if (dva.Length > 0)
				{
					System.ComponentModel.DefaultValueAttribute defaultAttribute = (System.ComponentModel.DefaultValueAttribute)dva[0];
					_default = defaultAttribute.Value;
				}
				// Bitmap properties get the Base64 converter, so images are written as PNG text;
				// other types get a TypeDescriptor converter through StyleType.
				if (p.PropertyType.Equals(typeof(System.Drawing.Bitmap)))
					yield return new StyleType(p.Name, new Style { key = p.Name }, p.PropertyType, _default, new Base64Converter()) { internalxmlname = ((StyleAttribute)sat[0]).XmlName };
				else
					yield return new StyleType(p.Name, new Style { key = p.Name }, p.PropertyType, _default) { internalxmlname = ((StyleAttribute)sat[0]).XmlName };
			}
		}
		protected virtual StyleType GetStyleFromXmlName(string xmlname)
		{
			// xmlname is the attribute's XmlName when it is set and the property name otherwise;
			// matching ignores case.
			return GetStyleTypes().FirstOrDefault(st => String.Equals(st.xmlname, xmlname, StringComparison.OrdinalIgnoreCase));			
		}
		#endregion
		#region XML Handling	

		[XmlAnyElement]
		public XmlElement[] otherElements
		{
			get
			{
				if (m_items == null)
					return null;
				XmlDocument doc = new XmlDocument();
				// Skips entries with a null StyleValue. Each element is named by the style's XML
				// name, holds the value as invariant text, and gets the Locked and Hidden
				// attributes only when they are set.
				return  m_items.Where(x=>x.Value!=null).Select(
                    kvp =>
                        {
                            StyleValue sv = kvp.Value;
                            StyleType st = GetStyleType(kvp.Key);
                            XmlElement xe = doc.CreateElement(st.xmlname);
                            xe.InnerText = st.GetConverter.ToInvariantString(sv.Value);
                            if (sv.locked)
                                xe.SetAttribute("Locked", "True");
                            if (sv.hidden)
                                xe.SetAttribute("Hidden", "True");
                            return xe;
                        }).ToArray();
			}
			set
			{
                // The setter clears existing entries first, so loading replaces rather than
                // merges.
                if (m_items != null)
                    m_items.Clear();
				if ((value != null) && (value.Length > 0))
				{
					if (m_items == null)
						m_items = new Dictionary<Style, StyleValue>(value.Length, new StyleComparer());
					foreach (XmlElement xe in value)
					{
						StyleType st = GetStyleFromXmlName(xe.Name);
						if (st != null)
						{
							StyleValue sv = new StyleValue();
							try
							{
								sv.Value = st.GetConverter.FromInvariantString(xe.InnerText);
							}
							catch (System.FormatException fe)
							{
								Central.Instance.ErrorHandler().ReportError(new System.FormatException("Key=" + xe.Name + " Type=" + st.type.Name, fe));
							}

                            // Only the exact text "True" sets a flag; any other value, or no
                            // attribute, leaves it false.
                            if (xe.GetAttribute("Locked") == "True")
								sv.locked = true;
                            if (xe.GetAttribute("Hidden") == "True")
								sv.hidden = true;
							// Keyed by the property name rather than the element name, so later
							// lookups by style name find the entry.
							m_items.Add(new Style() { key = st.name }, sv);
						}
					}
				}
			}
		}
		#endregion
	}
}
