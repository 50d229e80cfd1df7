/*
 * Declares an object that holds unparsed XML elements, loaded objects, their specifications and
 * XML text.
 */
using System.Collections;
using System.Collections.Generic;
using System.Xml;

namespace Evdavik.DynXML
{
	public interface IDynXML
	{
		IList<XmlElement> unknown{get;}
		IList dynobjects { get; }
		IEnumerable<IDynXMLSpecification> specs{get;}
		string xmltext {get; set; }
	}
}
