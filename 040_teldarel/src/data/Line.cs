/*
 * A row whose cells are repeated Cell elements with no wrapping container element.
 */
using System.Xml.Serialization;

namespace teldarel.data
{
    public class Line
    {
        [XmlElement("Cell")]
        public Cell[] cells;
    }
}
