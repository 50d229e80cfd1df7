/*
 * Pairs a result name with a probability; XmlSerializer writes only the public Probability field,
 * as attribute "p", so a deserialized instance keeps m_name null.
 */
using System;
using System.Xml.Serialization;

namespace Evdavik.DropZone
{
    [Serializable]
    public class Likeliness
    {
        protected IResultName m_name = null;
        [XmlAttribute("p")]
        public double Probability;

        public Likeliness()
        {
        }

        public Likeliness(IResultName name, double probability)
        {
            Probability = probability;
            m_name = name;
        }
    }
}
