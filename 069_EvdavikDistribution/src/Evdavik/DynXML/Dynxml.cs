/*
 * Lets an XML-serialized class hold a list of objects of varying types. DynClass exposes its
 * children through an XmlAnyElement array. On load, each element goes to the first spec that
 * returns an object, and elements no spec accepts are kept as unknown. On save, the kept unknown
 * elements come first, followed by the elements the specs produce. UniversalSpec handles one type,
 * matched by a "type" attribute holding its full name or else by element name. A single object of
 * the default spec is written as text instead.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;

namespace Evdavik.DynXML
{
	public class UniversalSpec : IDynXMLSpecification
	{
		public UniversalSpec (System.Type type, string elementname)
		{
			this.type = type;
			this.elementname = elementname;
		}

		/// <summary>
		/// The element name is taken from XmlType's TypeName, else from XmlRoot's ElementName, else
		/// from the class name. For example, a class Foo with only [XmlRoot("bar")] is matched as
		/// &lt;bar&gt;.
		/// </summary>
		public UniversalSpec (System.Type type)
		{
			this.type = type;
			object[] attributes = type.GetCustomAttributes (typeof (XmlTypeAttribute), false);
			if (attributes.Length > 0) {
				elementname = (attributes [0] as XmlTypeAttribute).TypeName;
				return;
			}
			attributes = type.GetCustomAttributes (typeof (XmlRootAttribute), false);
			if (attributes.Length > 0) {
				elementname = (attributes [0] as XmlRootAttribute).ElementName;
				return;
			}
			elementname = type.Name;
		}

		public Object Load (System.Xml.XmlElement node)
		{
			// When a type attribute is present, only its value decides the match, even if the
			// element name fits.
			XmlAttribute attribute = node.Attributes ["type"];
			if (attribute != null) {
				if (attribute.Value == type.FullName) {
					return Evdavik.Documents.XmlConverter.XMLToObject (node, type);
				}
				return null;
			} else {
				if (node.Name == elementname) {
					return Evdavik.Documents.XmlConverter.XMLToObject (node, type);
				}
				return null;
			}
		}

		public Object LoadText (string xmltext)
		{
			return Evdavik.Documents.XmlConverter.XMLToObject (xmltext, type);

		}

		public System.Xml.XmlElement Save (System.Object content)
		{
			// The type must match exactly, so an instance of a subclass gives null.
			if (content.GetType () == type) {
				return Evdavik.Documents.XmlConverter.ObjectToXMLElement (content, elementname, false);
			}
			return null;
		}

		public string SaveText (System.Object content)
		{
			XmlElement element = Evdavik.Documents.XmlConverter.ObjectToXMLElement (content, elementname, false);
			if (element == null) {
				return null;
			}
			// Only content that is plain text, with no child tags, can become the parent's text.
			if (element.InnerXml.Contains ("<")) {
				throw new NotSupportedException ("complex objects cannot be serialized as default objects, Classes ar allowed if they only haven an XmlText member");
			}
			return element.InnerXml;
		}

		public System.Type type;
		public string elementname;
		public bool IsDefault;

		bool IDynXMLSpecification.IsDefault { get { return IsDefault; } }
		public System.Type SerializedType { get { return type; } }

	}

	public abstract class DynClass : IDynXML
	{
		protected List<System.Xml.XmlElement> m_unknown;
		[XmlIgnore]
		public abstract IList dynobjects { get; }

		[XmlIgnore]
		public abstract IEnumerable<Evdavik.DynXML.IDynXMLSpecification> specs { get; }

		public DynClass ()
		{
			m_unknown = new List<System.Xml.XmlElement> ();
		}

		[XmlAnyElement]
		public System.Xml.XmlElement[] otherElements { get { return DynXmlSave (this); } set { DynXmlLoad (value, this); } }

		[XmlIgnore]
		IList<XmlElement> IDynXML.unknown { get { return m_unknown; } }

		string m_text;
		[XmlIgnore]
		string IDynXML.xmltext
		{
			get { return m_text; }
			set { m_text = value; }
		}

		[XmlText]
		public string MyText
		{
			get { return m_text; }
			set { m_text = value; }
		}

		public static void DynXmlLoad (System.Xml.XmlElement[] values, Evdavik.DynXML.IDynXML objects)
		{
			// Both lists are cleared first, so a load replaces any earlier content. With null
			// values the text is used instead: the single default spec turns it into one object,
			// and more than one default spec throws.
			objects.unknown.Clear ();
			objects.dynobjects.Clear ();
			if (values != null) {
				object ob;
				foreach (System.Xml.XmlElement node in values) {
					ob = null;
					foreach (IDynXMLSpecification spec in objects.specs) {
						ob = spec.Load (node);
						if (ob != null) {
							break;
						}
					}
					if (ob == null) {
						objects.unknown.Add (node);
					} else {
						objects.dynobjects.Add (ob);
					}
				}
			} else {
				if (! string.IsNullOrEmpty(objects.xmltext) ) {
					IDynXMLSpecification spec = null;
					foreach (IDynXMLSpecification specification in objects.specs) {
						if (specification.IsDefault) {
							if (spec != null) {
								throw new InvalidOperationException ("More than one default Member");
							}
							spec = specification;
						}
					}
					if (spec != null) {
						object ob = spec.LoadText (objects.xmltext);
						if (ob != null)
							objects.dynobjects.Add (ob);
					}
				}
			}
		}

		public static System.Xml.XmlElement[] DynXmlSave (Evdavik.DynXML.IDynXML objects)
		{
			// Clears the text first, so text is written only when exactly one object fits the
			// default spec and no unknown elements are kept. In that case no child elements are emitted.
			objects.xmltext = null;
			List<XmlElement> temp = new List<XmlElement> ();
			temp.AddRange (objects.unknown);
			if (objects.dynobjects.Count == 1 && objects.unknown.Count == 0) {
				IDynXMLSpecification spec = null;
				foreach (IDynXMLSpecification specification in objects.specs) {
					if (specification.IsDefault) {
						if (spec != null) {
							throw new InvalidOperationException ("More than one default Member");
						}
						spec = specification;
					}
				}
				if (spec != null && spec.SerializedType == objects.dynobjects [0].GetType ()) {
					objects.xmltext = spec.SaveText (objects.dynobjects [0]);
					return null;
				}
			}
			foreach (object ob in objects.dynobjects) {
				// Every spec is tried for each object and every non-null result is added, so an
				// object that two specs accept is written twice. Load, by contrast, stops at the
				// first match.
				foreach (IDynXMLSpecification spec in objects.specs) {
					var element = spec.Save (ob);
					if (element != null) {
						temp.Add (element);
					}
				}
			}
			return temp.ToArray ();
		}
	}
}
