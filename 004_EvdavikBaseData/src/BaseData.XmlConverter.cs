using System;
using System.Xml.Serialization;
using System.Xml;
using System.IO;
using System.ComponentModel;
using System.Globalization;

namespace Evdavik.Documents
{
    /// <summary>
    /// statische Helfer für die XML-Konversion
    /// </summary>
    public class XmlConverter
    {
        /// <summary>
        /// Object in ein XmlElement serialisieren
        /// </summary>
        /// <param name="newobject"></param>
        /// <param name="element"></param>
        /// <param name="AddTypeSpec"></param>
        public static void ObjectToXML(object newobject, XmlElement element, bool AddTypeSpec = true)
        {
            // The root element that XmlSerializer writes is dropped. Its children are copied under
            // the given element, and of its attributes only those without a namespace are copied,
            // which skips the xmlns declarations.
            XmlSerializer s = new XmlSerializer(newobject.GetType());
            StringWriter sw = new StringWriter();
            XmlTextWriter xw = new XmlTextWriter(sw);
            xw.Formatting = System.Xml.Formatting.Indented;
            s.Serialize(xw, newobject);
            XmlDocument srcdoc = new XmlDocument();
            srcdoc.LoadXml(sw.ToString());
            sw.Close();
            foreach (XmlNode xn in srcdoc.DocumentElement.ChildNodes)
            {
                // ImportNode copies nodes from the temporary document into the target's owner
                // document, which is needed before appending.
                element.AppendChild(element.OwnerDocument.ImportNode(xn, true));
            }
            foreach (XmlAttribute xn in srcdoc.DocumentElement.Attributes)
            {
                if (string.IsNullOrEmpty(xn.NamespaceURI))
                {
                    element.SetAttribute(xn.Name, xn.Value);
                }
            }
            if (AddTypeSpec)
            {
                // Stores the full type name, so XMLToObject(XmlElement) can find the type again
                // through Type.GetType or among the loaded assemblies.
                element.SetAttribute("type", newobject.GetType().FullName);
            }
        }
        /// <summary>
        /// erzeuge ein XmlElement von einem Object mit dem angebenen Elementname
        /// </summary>
        /// <param name="doc"></param>
        /// <param name="newobject"></param>
        /// <param name="elementname"></param>
        /// <param name="AddTypeSpec"></param>
        /// <returns></returns>
        public static XmlElement ObjectToXMLElement(XmlDocument doc, object newobject, string elementname, bool AddTypeSpec = true)
        {
            var item = doc.CreateElement(elementname);
            ObjectToXML(newobject, item, AddTypeSpec);
            return item;
        }
        /// <summary>
        /// erzeuge ein XmlElement von einem Object mit dem angebenen Elementname
        /// </summary>
        /// <param name="newobject"></param>
        /// <param name="elementname"></param>
        /// <param name="AddTypeSpec"></param>
        /// <returns></returns>
        public static XmlElement ObjectToXMLElement(object newobject, string elementname, bool AddTypeSpec = true)
        {
            return ObjectToXMLElement(new XmlDocument(), newobject, elementname, AddTypeSpec);
        }

        /// <summary>
        /// erzeuge ein Object aus einem XmlElement und bestimme den Typ
        /// </summary>
        /// <param name="xml"></param>
        /// <returns></returns>
        public static object XMLToObject(XmlElement xml)
        {
            if (xml == null)
            {
                return null;
            }
            string typeName = xml.GetAttribute("type");
            if (string.IsNullOrEmpty(typeName))
            {
                // With no type attribute the content is read as a string. A short name like Int32
                // fails Type.GetType and is retried with the System. prefix.
                typeName = "String";
            }
            Type type = Type.GetType(typeName);
            if (type == null)
            {
                type = Type.GetType("System." + typeName);
            }
            if (type == null)
            {
                // A full name without assembly is found by Type.GetType only in this assembly or mscorlib.
                foreach (var assembly in AppDomain.CurrentDomain.GetAssemblies())
                {
                    if ((type = assembly.GetType(typeName)) != null)
                        break;
                }
            }
            return XMLToObject(type == typeof(string) ? xml.InnerText : xml.InnerXml, type);
        }
        /// <summary>
        /// determine the <paramref name="ElementType"/> and try to deserialize
        /// </summary>
        /// <param name="xml"></param>
        /// <param name="ElementType"></param>
        /// <returns></returns>
        public static object XMLToObject(XmlElement xml, Type ElementType)
        {
            // An element that is missing or empty gives null, not a default instance.
            if (string.IsNullOrEmpty(xml?.InnerXml))
            {
                return null;
            }
            return XMLToObject(ElementType == typeof(string) ? xml.InnerText : xml.InnerXml, ElementType);
        }
        /// <summary>
        /// try to deserialize and try to deserialize
        /// </summary>
        /// <param name="xml"></param>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public static T XMLToObject<T>(XmlElement xml) where T : class
        {
            return (T)XMLToObject(xml, typeof(T));
        }

        /// <summary>
        /// assume one type attribute
        /// </summary>
        /// <param name="xml"></param>
        /// <param name="ElementType"></param>
        /// <returns></returns>
        public static object XMLToObject(string xml, Type ElementType)
        {
            if (ElementType == typeof(string))
            {
                // already a string
                return xml;
            }
            if (ElementType.IsValueType)
            {
                // use the TypeCoverter assuming a formated element
                TypeConverter converter = TypeDescriptor.GetConverter(ElementType);
                if (converter.CanConvertFrom(typeof(string)))
                {
                    // Value types are read from text with the invariant culture, so the file
                    // format does not depend on the machine culture.
                    return converter.ConvertFrom(null, CultureInfo.InvariantCulture, xml);
                }
                return null;
            }
            if (ElementType.IsArray)
            {
                throw new InvalidOperationException("unsupported type for deserialization");
            }

            XmlSerializer s = new XmlSerializer(ElementType);
            // The inner XML is wrapped in a root named after the type's XmlRoot or XmlType name,
            // the counterpart of the root that ObjectToXML drops. Example: content <A>1</A> for
            // type Foo becomes <Foo><A>1</A></Foo>.
            XmlTextReader xr = new XmlTextReader(new StringReader(string.Format("<?xml version=\"1.0\" encoding=\"utf-8\"?>"
                + "<{0}>{1}</{0}>", XMLTypeName(ElementType), xml)));
            // No resolver is set, so external entities and DTDs are not fetched while reading.
            xr.XmlResolver = null;
            return s.Deserialize(xr);
        }
        /// <summary>
        /// assume that the element is already wrapped into a root element[for Arrays and Enumerables]
        /// </summary>
        /// <param name="xml"></param>
        /// <param name="ElementType"></param>
        /// <returns></returns>
        public static object XMLRootToObject(string xml, Type ElementType)
        {
            if (ElementType == typeof(string))
            {
                // already a string
                return xml;
            }
            if (ElementType.IsValueType)
            {
                // use the TypeCoverter assuming a formated element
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

            XmlSerializer s = new XmlSerializer(ElementType);
            // Unlike XMLToObject, the given string must already contain its root element.
            XmlTextReader xr = new XmlTextReader(new StringReader("<?xml version=\"1.0\" encoding=\"utf-8\"?>" + xml));
            xr.XmlResolver = null;
            return s.Deserialize(xr);
        }
        /// <summary>
        /// Der Xml-Name des Typ <seealso cref="XmlTypeAttribute"/><seealso cref="XmlRootAttribute"/>
        /// </summary>
        /// <param name="T"></param>
        /// <returns></returns>
        public static string XMLTypeName(Type T)
        {
            object[] attrs = T.GetCustomAttributes(typeof(XmlRootAttribute), false);
            if (attrs.Length > 0)
            {
                // An XmlRoot attribute without an explicit name falls through to the XmlType name or
                // the type name; an XmlType attribute without a name yields an empty or null name.
                string rootName = ((XmlRootAttribute)attrs[0]).ElementName;
                if (!string.IsNullOrEmpty(rootName))
                {
                    return rootName;
                }
            }
            attrs = T.GetCustomAttributes(typeof(XmlTypeAttribute), false);
            if (attrs.Length > 0)
            {
                return ((XmlTypeAttribute)attrs[0]).TypeName;
            }
            return T.Name;
        }
    }
}
