/*
 * A goal rule: its id, the title shown beside its checkbox, and action, a space-separated list of
 * strategy ids.
 */
namespace norlebex.FRegeln {
    using System.Xml.Serialization;
    
    public class Regel {
        
        [XmlAttributeAttribute()]
        public int id;
        
        [XmlAttributeAttribute()]
        public string title;
        
        [XmlAttributeAttribute()]
        public string action;
    }
}
