/*
 * Maps an index attribute to the name given as element text.
 */
using System.Xml.Serialization;

namespace teldarel.data
{
    public class Branchentitel
    {
        [XmlAttribute]
        public int index { get; set; }

        [XmlText]
        public string name { get; set; }
    }
}
