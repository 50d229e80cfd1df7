using System;
using System.Xml.Serialization;

namespace teldarel.data
{
    /// <summary>
    /// Weights of the credit line calculator (051): collateral values per asset position and
    /// multiples of the earnings figures; the defaults come from the risk category catalogue.
    /// </summary>
    [Serializable]
    public class KreditrahmenKatalog
    {
        [XmlAttribute] public double mobileSA;
        [XmlAttribute] public double immobileSA;
        [XmlAttribute] public double andereAnlagen;
        [XmlAttribute] public double geleisteteAnzahlungenSA;
        [XmlAttribute] public double forderungen;
        [XmlAttribute] public double vorratsvermoegen;
        [XmlAttribute] public double wertpapiereuv;
        [XmlAttribute] public double liquidemittel;
        [XmlAttribute] public double EBIT;
        [XmlAttribute] public double FCF;
        [XmlAttribute] public double gewinn;
    }
}
