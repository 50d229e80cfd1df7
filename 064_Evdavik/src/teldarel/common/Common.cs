/*
 * Describes an XML-serializable menu made of menuitem elements, each holding a link text and a
 * titel attribute.
 */
using System.Xml.Serialization;

using Microsoft.VisualBasic;

namespace teldarel.common
{
	public class menu
	{
       [XmlElement("menuitem")] public menuitem[] items;
	}

	public class menuitem
	{
		[XmlText]       public string link;
		[XmlAttribute]  public string titel;
	}

}
