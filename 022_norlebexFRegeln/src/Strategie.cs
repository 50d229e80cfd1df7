/*
 * A catalogue strategy: id and title attributes, with the element's text as its description.
 */
namespace norlebex.FRegeln {
    using System;
    using System.Xml.Serialization;
    
    public class Strategie : IComparable {
        
        [XmlAttributeAttribute()]
        public string title;
        
        [XmlAttributeAttribute()]
        public string id;
        
        [XmlTextAttribute()]
        public string text;
        
        /// <summary>
        /// Orders by description length, so sorting puts shorter texts first; throws if either text
        /// is null or obj is not a Strategie.
        /// </summary>
        public virtual int CompareTo(object obj) {
            return this.text.Length.CompareTo(((Strategie)(obj)).text.Length);
        }
    }
}
