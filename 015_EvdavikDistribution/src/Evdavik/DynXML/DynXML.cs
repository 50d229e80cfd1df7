using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;

namespace Evdavik.DynXML
{
	/// <summary>
	/// implementation for IDynXMLSpecification-type member.
	/// </summary>
	public class UniversalSpec : IDynXMLSpecification
	{
		/// <summary>
		/// the type to be serialized 
		/// </summary>
		public Type type;
		public string elementname;
		public bool IsDefault;

		/// <summary>
		/// Both fields are taken as given; no check ties the element name to the type's XML
		/// attributes.
		/// </summary>
		public UniversalSpec(Type type, string elementname)
		{
			this.type = type;
			this.elementname = elementname;
		}
		/// <summary>
		/// Element name precedence: XmlType name first, then XmlRoot element name, then the plain
		/// type name. Attributes are not inherited here (second argument false).
		/// </summary>
		public UniversalSpec(Type type)
		{
			this.type = type;
			object[] att = type.GetCustomAttributes(typeof(XmlTypeAttribute), false);
			if (att.Length>0)
			{
				elementname = (att[0] as XmlTypeAttribute).TypeName;
			}
			else
			{
				att = type.GetCustomAttributes(typeof(XmlRootAttribute), false);
				if (att.Length > 0)
				{
					elementname = (att[0] as XmlRootAttribute).ElementName;
				}
				else
				{
					elementname = type.Name;
				}
			}
		}

		/// <summary>
		/// A "type" attribute, when present, decides alone: a mismatch returns null even if the
		/// element name would match. Without it, only the element name is compared.
		/// </summary>
		public object Load(XmlElement node)
		{
			XmlAttribute attr = node.Attributes["type"];
			if (attr != null)
			{
				if (attr.Value == type.FullName)
					return Evdavik.Documents.XmlConverter.XMLToObject(node, type);
				else
					return null;
			}
			else
			{
				if (node.Name == elementname)
				{
					return Evdavik.Documents.XmlConverter.XMLToObject(node, type);
				}
			}
			return null;
		}

		public object LoadText(string xmltext)
		{
			return Evdavik.Documents.XmlConverter.XMLToObject(xmltext, type);
		}

		/// <summary>
		/// Exact type match only; a subclass of the type yields null, so another spec may pick it
		/// up.
		/// </summary>
		public XmlElement Save(object content)
		{
			if (content.GetType() != type)
				return null;
			else
				return Evdavik.Documents.XmlConverter.ObjectToXMLElement(content, elementname, false);
		}

		/// <summary>
		/// No type check here, unlike Save. Only content that serializes to plain text is accepted;
		/// any child element makes the inner XML contain "&lt;" and is rejected.
		/// </summary>
		public string SaveText(object content)
		{
			XmlElement element = Evdavik.Documents.XmlConverter.ObjectToXMLElement(content, elementname, false);
			if (element == null)
				return null;
			if (element.InnerXml.Contains("<"))
				throw new NotSupportedException("complex objects cannot be serialized as default objects, Classes ar allowed if they only haven an XmlText member");
			return element.InnerXml;
		}

		bool IDynXMLSpecification.IsDefault
		{
			get { return IsDefault; }
		}

		public Type SerializedType
		{
			get { return type; }
		}
	}
	/// <summary>
	/// serlizing & deserializing a class with dynamic member
	/// </summary>
	public abstract class DynClass: IDynXML
	{
		/// <summary>
		/// the member declaring the dynamic collection
		/// </summary>
		/// <returns>a collection derived from IList (please, don't abuase: follow the intention!)</returns>
		[XmlIgnore]
		public abstract IList dynobjects { get; }
		/// <summary>
		/// the members declaring the possible types inside the dynamic collection
		/// </summary>
		[XmlIgnore]
		public abstract IEnumerable<IDynXMLSpecification> specs { get; }

		/// <summary>
		/// does not initialize the members of the class.
		/// </summary>
		public DynClass()
		{
			// The unknown list must exist before the serializer can set otherElements, because
			// loading clears and fills it.
			m_unknown = new List<XmlElement>();
		}

		/// <summary>
		/// serialize/deserialize XmlAnyElemnt
		/// </summary>
		[XmlAnyElement]
		public XmlElement[] otherElements
		{
			get
			{
				// Reading this property during serialization also resets the text member as a side
				// effect, so MyText must be read after it for the plain-text form to appear.
				return DynXmlSave(this);
			}
			set
			{
				DynXmlLoad(value, this);
			}
		}

		protected List<XmlElement> m_unknown;
		[XmlIgnore]
		IList<XmlElement> IDynXML.unknown
		{
			get { return m_unknown; }
		}

		private string m_text;
		[XmlIgnore]
		string IDynXML.xmltext
		{
			get {return m_text; }
			set { m_text = value; }
		}

		[XmlText]
		public string MyText
		{
			get { return m_text; }
			set { m_text = value; }
		}

		/// <summary>
		/// deserialize IDynXML
		/// </summary>
		/// <remarks>
		/// If value is empty, you need to check xmltext.
		/// </remarks>
		/// <param name="values"></param>
		/// <param name="objects"></param>
		public static void DynXmlLoad(XmlElement[] values, IDynXML objects)
		{
			// Loading replaces rather than merges: both the unknown and the dynamic lists are
			// emptied first, even when values is null.
			objects.unknown.Clear();
			objects.dynobjects.Clear();
			if (values != null)
			{
				object o;
				foreach (XmlElement element in values)
				{
					o = null;
					// The first spec that returns non-null wins, so spec order decides ambiguous
					// elements; elements no spec accepts are kept verbatim in unknown so they
					// survive a later save.
					foreach (IDynXMLSpecification spec in objects.specs)
					{
						o = spec.Load(element);
						if (o != null)
						{
							break;
						}
					}
					if (o == null)
					{
						objects.unknown.Add(element);
					}
					else
					{
						objects.dynobjects.Add(o);
					}
				}
			}
			else
			{
				// With no child elements the object may have been saved in plain-text form; only
				// the single default spec can read it back.
				if (string.IsNullOrEmpty(objects.xmltext) == false)
				{
					// find default
					IDynXMLSpecification specdefault = null;
					foreach (IDynXMLSpecification spec in objects.specs)
					{
						if (spec.IsDefault)
						{
							// More than one default spec is an error here and in DynXmlSave,
							// checked each time the specs are walked.
							if (specdefault != null)
								throw new InvalidOperationException("More than one default Member");
							else
								specdefault = spec;
						}
					}
					// if a default handler is found, load it from xmltext
						if (specdefault != null)
						{
							object o = specdefault.LoadText(objects.xmltext);
						if (o != null)
							objects.dynobjects.Add(o);
					}
				}
			}
		}
		/// <summary>
		/// serialize IDynXML
		/// </summary>
		/// <param name="objects"></param>
		/// <returns></returns>
		public static XmlElement[] DynXmlSave(IDynXML objects)
		{
			// Cleared first so a previous plain-text result does not leak into an element-based
			// save.
			objects.xmltext = null;
			List<XmlElement> elements = new List<XmlElement>();
			// Unknown elements are written first, ahead of the known objects.
			elements.AddRange(objects.unknown);
			// single default handler produces plain text, unless unknown elements are kept
			// find default
			if (objects.dynobjects.Count == 1 && objects.unknown.Count == 0)
			{
				IDynXMLSpecification specdefault = null;
				foreach (IDynXMLSpecification spec in objects.specs)
				{
					if (spec.IsDefault)
					{
						if (specdefault != null)
							throw new InvalidOperationException("More than one default Member");
						else
							specdefault = spec;
					}
				}
				// if a default handler is found, test if the known object uses it
				if (specdefault != null)
					if (specdefault.SerializedType == objects.dynobjects[0].GetType())
				{
					objects.xmltext = specdefault.SaveText(objects.dynobjects[0]);
					// Returning null means no child elements, so the serializer writes only the
					// text.
					return null;
				}
			}
			foreach (object o in objects.dynobjects)
			{
				// Every spec is asked, so an object accepted by several specs is written once per
				// matching spec; an object no spec accepts is silently left out.
				foreach (IDynXMLSpecification spec in objects.specs)
				{
					XmlElement element = spec.Save(o);
					if (element != null)
						elements.Add(element);
				}
			}
			return elements.ToArray();
		}
	}
}
