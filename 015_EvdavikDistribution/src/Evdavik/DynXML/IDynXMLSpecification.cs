/*
 * Declares how one object type is converted to and from an XmlElement or XML text.
 */
using System;
using System.Xml;

namespace Evdavik.DynXML
{
	public interface IDynXMLSpecification
	{
		Object Load(XmlElement node);
		XmlElement Save(Object content);

		bool IsDefault{get;}
		Object LoadText(string xmltext);
		string SaveText(Object content);
		Type SerializedType{get;}
	}
}
