/*
 * Converts process parameters between XML elements and an RFParameterSet. FromXml reads one
 * element and picks its shape in this order: period children become a double list, any other child
 * elements become a Cabinet, and plain text is typed by the declared parameter. When no parameter
 * is declared, the text is tried as double, then bool, then string. The ToXml overloads write the
 * other direction: scalars become invariant-culture inner text, and lists become period children.
 * A list with an offset lower bound also gets a startindex attribute, so FromXml can rebuild the
 * same indexes for a double list.
 */
using System.Collections.Generic;
using Evdavik.Destiny;
using System;
using System.Xml;
using Evdavik.Distribution;
using System.Collections;
using Evdavik.Matrix;
using Evdavik.Documents;
using System.Linq;
using System.Globalization;

namespace Evdavik.TimeSeries
{
	public static class ParameterConverter
	{

		/// <summary>
		/// Only x.Name and the element's content are used here; param is looked at only for
		/// elements that have neither period children nor other child elements.
		/// </summary>
		public static void FromXml(this RFParameterSet ps, System.Xml.XmlElement x, IEnumerable<RFParameter> param)
		{
			IList<double> l; 
			if (x.SelectNodes("period").Count > 0)
			{
				// With startindex the list keeps an offset lower bound, so startindex -1 makes the
				// first period value index -1; without it, a plain list starts at 0.
				if (x.HasAttribute("startindex"))
					l = IndexOffsetArray<double>.Create(int.Parse(x.Attributes["startindex"].Value, NumberFormatInfo.InvariantInfo));
				else
					l = new List<double>();
				foreach(XmlNode n in x.SelectNodes("period"))
				{
					double d;
					// NumberStyles.Any under invariant culture also accepts group separators, so
					// "1,000" reads as 1000. Text that fails to parse is not stored, which moves
					// every later value one index down.
					if (double.TryParse(
						n.InnerText,
						NumberStyles.Any,
						NumberFormatInfo.InvariantInfo,
						out d))
						l.Add(d);
				}
				ps.SetList(x.Name,ParamType.Double,l);
			}
			else
				
				if (x.SelectNodes("*").Count > 0)
				{
					object c = XmlConverter.XMLToObject(x.InnerXml,typeof(Cabinet));
					ps[x.Name,ParamType.Cabinet]=c;
				}
				else
				{
					// FirstOrDefault takes the first declared parameter with this name if names
					// repeat.
					var p = param.Where(y=>y.name==x.Name).FirstOrDefault();
					if (p!=null)
					{
						switch(p.paramtype)
						{
							case ParamType.Cabinet :
								object c = XmlConverter.XMLToObject(x.InnerXml,typeof(Cabinet));
								ps[x.Name,ParamType.Cabinet]=c;
								break;
							case ParamType.String :
								ps[x.Name,ParamType.String]=x.InnerText;
								break;
							case ParamType.Bool :
								bool b;
								// If the text fails to parse, nothing is stored, and any earlier
								// value under this name stays.
								if (bool.TryParse(x.InnerText,out b))
									ps[x.Name,ParamType.Bool]=b;
								break;
							case ParamType.Double :
								double d;
								if (double.TryParse(x.InnerText,NumberStyles.Float,NumberFormatInfo.InvariantInfo,out d))
									ps[x.Name,ParamType.Double]=d;
								break;
						}
					}
					else
					if (x.Name=="Formula")
						ps[x.Name,ParamType.String]=x.InnerText;
					else
					{
 						double d;
						if (double.TryParse(x.InnerText,NumberStyles.Float,NumberFormatInfo.InvariantInfo,out d))
							ps[x.Name,ParamType.Double]=d;
						else
						{
							bool b;
							if (bool.TryParse(x.InnerText,out b))
								ps[x.Name,ParamType.Bool]=b;
							else
								ps[x.Name,ParamType.String]=x.InnerText;
						}
					}
				}
		}


		public static void ToXml(this XmlElement xml, double d)
		{
			// Invariant culture writes "0.5" rather than "0,5", matching the invariant parse in
			// FromXml.
			xml.InnerText = d.ToString(NumberFormatInfo.InvariantInfo);
		}

		public static void ToXml(this XmlElement xml, bool b)
		{
			xml.InnerText = b.ToString(NumberFormatInfo.InvariantInfo);
		}

		public static void ToXml(this XmlElement xml, XmlDocument doc, IList<double> pa)
		{
			int min = 0;
			// Only offset arrays get startindex; a plain list is written without it and reads back
			// starting at 0.
			if (pa is IndexOffsetArray<double>)
			{
				min = (pa as IndexOffsetArray<double>).lowerbound;
				var a = doc.CreateAttribute("startindex");
				a.Value = min.ToString(NumberFormatInfo.InvariantInfo);
				xml.Attributes.Append(a);
			}
			foreach(var d in pa)
			{
				var n = doc.CreateElement("period");
				n.InnerText = d.ToString(NumberFormatInfo.InvariantInfo);
				xml.AppendChild(n);
				min++;
			}
		}

		public static void ToXml(this XmlElement xml, XmlDocument doc, IList<bool> pa)
		{
			int min = 0;
			if (pa is IndexOffsetArray<bool>)
			{
				min = (pa as IndexOffsetArray<bool>).lowerbound;
				var a = doc.CreateAttribute("startindex");
				a.Value = min.ToString(NumberFormatInfo.InvariantInfo);
				xml.Attributes.Append(a);
			}
			foreach(var d in pa)
			{
				var n = doc.CreateElement("period");
				// bool.ToString writes "True" or "False" as each period's text.
				n.InnerText = d.ToString(NumberFormatInfo.InvariantInfo);
				xml.AppendChild(n);
				min++;
			}
		}

		public static void ToXml(this XmlElement xml, XmlDocument doc, IList<string> pa)
		{
			int min = 0;
			if (pa is IndexOffsetArray<string>)
			{
				min = (pa as IndexOffsetArray<string>).lowerbound;
				var a = doc.CreateAttribute("startindex");
				a.Value = min.ToString(NumberFormatInfo.InvariantInfo);
				xml.Attributes.Append(a);
			}
			foreach(var d in pa)
			{
				var n = doc.CreateElement("period");
				n.InnerText = d.ToString();
				xml.AppendChild(n);
				min++;
			}
		}
	
		public static void ToXml(this XmlElement xml, XmlDocument doc, IList<Cabinet> pa)
		{
			int min = 0;
			if (pa is IndexOffsetArray<Cabinet>)
			{
				min = (pa as IndexOffsetArray<Cabinet>).lowerbound;
				var a = doc.CreateAttribute("startindex");
				a.Value = min.ToString(NumberFormatInfo.InvariantInfo);
				xml.Attributes.Append(a);
			}
			foreach(var d in pa)
			{
				var n = doc.CreateElement("period");
				// Each Cabinet is serialized into its own period element before that element is
				// attached.
				XmlConverter.ObjectToXML(d,n);
				xml.AppendChild(n);
				min++;
			}
		}

		public static void ToXml(this XmlElement xml, Cabinet d)
		{
			XmlConverter.ObjectToXML(d, xml);
		}
	}
}
