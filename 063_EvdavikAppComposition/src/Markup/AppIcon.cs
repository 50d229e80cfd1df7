/*
 * An XML element whose name attribute labels an icon and whose text content holds its ImageCode.
 */
using System.Xml.Serialization;

namespace Evdavik.AppComposition.Markup
{
    public class AppIcon
    {
        [XmlAttribute]
        public string name { get; set; }

        [XmlText]
        public string ImageCode { get; set; }
    }
}
