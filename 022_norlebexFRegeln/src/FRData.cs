namespace norlebex.FRegeln {
    using System.Xml.Serialization;
    
    /// <summary>
    ///This class represents the selected goals which are stored as XML-Element in the document
    ///</summary>
    public class FRData {
        
        /// <summary>
        /// Each selected goal id is written as its own "int" element, not as one list value.
        /// </summary>
        [XmlElementAttribute("int")]
        public int[] items;
        
        /// <summary>
        /// Starts with an empty array rather than null, so a fresh document holds no selected
        /// goals.
        /// </summary>
        public FRData() {
            this.items = new int[0];
        }
        
        public FRData(int[] n) {
            this.items = n;
        }
    }
}
