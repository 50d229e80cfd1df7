/*
 * One labelled number, with both parts read from the XML attributes label and value.
 */
using System.Xml.Serialization;

namespace teldarel.data
{
    public class Cell
    {
        [XmlAttribute("label")]
        public string label;

        [XmlAttribute("value")]
        public double value;
    }
}
