/*
 * A choice whose text is the element content and whose number is an attribute.
 */
using System.Xml.Serialization;

namespace teldarel.data
{
    public class branchenoption
    {
        [XmlText]
        public string text { get; set; }

        [XmlAttribute]
        public float value { get; set; }
    }
}
