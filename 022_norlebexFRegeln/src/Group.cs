/*
 * A group entry of the catalogue, read from its title and id attributes.
 */
namespace norlebex.FRegeln {
    using System.Xml.Serialization;
    
    public class Group {
        
        [XmlAttributeAttribute()]
        public string title;
        
        [XmlAttributeAttribute()]
        public string id;
    }
}
