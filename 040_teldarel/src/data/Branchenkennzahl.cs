/*
 * Holds five double ratios read from XML and keyed by an index attribute; Bezeichnung is left out
 * of serialization.
 */
using System.Xml.Serialization;

using Evdavik.Properties;

namespace teldarel.data
{
    public class Branchenkennzahl : PropertyProvider
    {
        [XmlAttribute]
        public int index;

        [XmlIgnore]
        public string Bezeichnung;

        public double AfA;
        public double Material;
        public double Personal;
        public double sonstigeKosten;
        public double Zinsen;        
    }
}
