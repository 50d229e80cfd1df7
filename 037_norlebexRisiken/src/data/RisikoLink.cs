/*
 * Link to a risk by its Nr, serialized as an XML attribute; Clone returns a new link with the same
 * Nr.
 */
using System;

namespace norlebex.Risiken.data
{
    public class RisikoLink : ICloneable
    {
        [System.Xml.Serialization.XmlAttribute]
        public string Nr { get; set; }
            
        public object Clone()
        {
            return new RisikoLink()
            {
                Nr = this.Nr
            };
        }

    }
}
