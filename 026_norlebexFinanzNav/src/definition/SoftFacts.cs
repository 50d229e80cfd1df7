/*
 * The XML root that holds the list of perspectives.
 */
using System.Xml.Serialization;

namespace norlebex.FinanzNav.definition
{
    [XmlType("SoftFacts")]
    public class SoftFacts
    {
        [XmlElement("Perspektive")]
        public Perspektive[] perspektiven;
       
    }
}
