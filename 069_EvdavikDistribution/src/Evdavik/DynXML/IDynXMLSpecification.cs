/*
 * Contract for converting objects of one type to and from XML, either as an XmlElement or as text.
 */
using System;
using System.Xml;

namespace Evdavik.DynXML
{
    public interface IDynXMLSpecification
    {
        Object Load(XmlElement node);

        XmlElement Save(Object content);

        Boolean IsDefault { get; }

        Object LoadText(String xmltext);

        String SaveText(Object content);

        Type SerializedType { get; }
    }
}
