/*
 * Converts objects to and from XML fragments. Reference types go through XmlSerializer, and value
 * types go through their TypeConverter using the invariant culture. Serializing writes the object
 * as a standalone indented document, then copies that document's root children and un-namespaced
 * attributes onto an element the caller supplies. Deserializing wraps the inner XML in a root
 * element named by XMLTypeName so XmlSerializer can read it. Strings pass through unchanged, and
 * array types throw.
 */
namespace Evdavik.Documents
{
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.IO;
    using System.Reflection;
    using System.Xml;
    using System.Xml.Serialization;

    public class XmlConverter
    {
	    public static void ObjectToXML(Object newobject, XmlElement element, bool AddTypeSpec)
	    {
		    XmlSerializer xser = new XmlSerializer(newobject.GetType());
		    StringWriter sw = new StringWriter();
		    XmlTextWriter xtw = new XmlTextWriter(sw);
		    xtw.Formatting = Formatting.Indented;
		    xser.Serialize(xtw, newobject);
		    XmlDocument doc = new XmlDocument();
		    doc.LoadXml(sw.ToString()); 
		    sw.Close();
		    // Only the root's children and attributes are moved, so the target element takes the
		    // place of the serializer's root. ImportNode is required because these nodes belong to
		    // a different XmlDocument.
		    foreach (XmlNode node in doc.DocumentElement.ChildNodes)
		    {
			    element.AppendChild(element.OwnerDocument.ImportNode(node, true)); 
		    } 
		    foreach(XmlAttribute attr in doc.DocumentElement.Attributes)
		    {
			    // Skips namespaced attributes, such as the namespace declarations the serializer
			    // puts on the root.
			    if(string.IsNullOrEmpty(attr.NamespaceURI))
				    element.SetAttribute(attr.Name,attr.Value);
		    }
	    }

	    static public XmlElement ObjectToXMLElement(XmlDocument doc, object newobject,string elementname, bool AddTypeSpec = true)
	    {      
		    XmlElement retVal = doc.CreateElement(elementname);
		    ObjectToXML(newobject, retVal,AddTypeSpec);
		    return retVal;
	    }
   	
	    static public XmlElement ObjectToXMLElement(object newobject, string elementname, bool AddTypeSpec = true)
	    {
		    XmlDocument doc = new XmlDocument();
		   return ObjectToXMLElement(doc, newobject,elementname, AddTypeSpec);
	    }

	    public static object XMLToObject(XmlElement xml, System.Type ElementType)
	    {
		    // A null element, or one with no inner content, yields null rather than a default
		    // value.
		    if (string.IsNullOrEmpty(xml?.InnerXml))
			    return null;

		    // Strings get InnerText so entities are decoded, while other types receive the raw
		    // markup.
		    return XMLToObject(ElementType == typeof(string) ? xml.InnerText : xml.InnerXml, ElementType);
	    }

	    public static T XMLToObject<T>(XmlElement xml) where T : class
	    {
		    return (T) XMLToObject(xml, typeof(T));
	    }

	    public static object XMLToObject(string xml, System.Type ElementType)
        {
            if (ElementType == typeof(string))
                return xml;
            // Value types are parsed from text. For example, "1.5" for double gives 1.5 whatever
            // the local decimal separator is. A type with no string conversion returns null.
            if (ElementType.IsValueType)
            {
                TypeConverter converter = TypeDescriptor.GetConverter(ElementType);
                if (converter.CanConvertFrom(typeof(string)))
                {
                    return converter.ConvertFrom(null, CultureInfo.InvariantCulture, xml);
                }
                return null;
            }
            if (ElementType.IsArray)
            {
                throw new InvalidOperationException("unsupported type for deserialization");
            }
	        XmlSerializer xSer = new XmlSerializer(ElementType);
            // Wraps the fragment in the root that XmlSerializer expects. For example, with
            // XmlRoot("Point") and "<X>1</X>", the input becomes "<Point><X>1</X></Point>". A null
            // XmlResolver stops external resources from being fetched.
            XmlTextReader xReader = new XmlTextReader(new System.IO.StringReader(string.Format("<?xml version=\"1.0\" encoding=\"utf-8\"?><{0}>{1}</{0}>",XMLTypeName(ElementType),xml)));
            xReader.XmlResolver = null;
	       return xSer.Deserialize(xReader);
        } 
   	
        /// <summary>
        /// Unlike XMLToObject, the xml here must already contain its root element, and only the XML
        /// declaration is prepended.
        /// </summary>
        public static object XMLRootToObject(string xml, System.Type ElementType)
        {
            if (ElementType==typeof(string))
                return xml;
            if (ElementType.IsValueType)
            {
                TypeConverter converter = TypeDescriptor.GetConverter(ElementType);
                if (converter.CanConvertFrom(typeof(string)))
                {
                    return converter.ConvertFrom(null, CultureInfo.InvariantCulture, xml);
                }
                return null;
            }
            if (ElementType.IsArray)
            {
                throw new InvalidOperationException("unsupported type for deserialization");
            }
	        var xSer = new XmlSerializer(ElementType);
            XmlTextReader xReader = new XmlTextReader(new System.IO.StringReader("<?xml version=\"1.0\" encoding=\"utf-8\"?>"+xml));
            xReader.XmlResolver = null;
	        return xSer.Deserialize(xReader);
        }


        /// <summary>
        /// Picks a non-empty XmlRoot ElementName first, then the XmlType TypeName, and otherwise
        /// the CLR type name.
        /// </summary>
        public static string XMLTypeName(System.Type T)
        {
            var methodInfos = T.GetCustomAttributes(typeof(XmlRootAttribute),false);
            if (methodInfos.Length > 0 && !string.IsNullOrEmpty(((XmlRootAttribute) methodInfos[0]).ElementName))
                return ((XmlRootAttribute) methodInfos[0]).ElementName;
            methodInfos = T.GetCustomAttributes(typeof(XmlTypeAttribute),false);
            if (methodInfos.Length > 0)
                return ((XmlTypeAttribute) methodInfos[0]).TypeName;
            return T.Name;
        }
    }
}
