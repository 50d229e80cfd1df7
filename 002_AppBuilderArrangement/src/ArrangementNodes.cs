/*
 * Wraps the arrangement's nodes in one array, built from facility nodes in their given order, and
 * finds a node by its type name.
 */
using System.Linq;
using AppBuilder.Facility;
using System.Xml.Serialization;

namespace AppBuilder.Arrangement
{
    public class ArrangementNodes
    {
        [XmlElement("Node")]
        public ArrangementNode[] Nodes;
        public ArrangementNodes() { }
        public ArrangementNodes(System.Collections.Generic.IEnumerable<FacilityNode> fs)
        {
            Nodes = fs.Select(x => new ArrangementNode(x)).ToArray();
        }

        public ArrangementNode this[string key]
        {
            get
            {
                var f = Nodes;
                if (f == null) return null;
                // The first NodeType match ignoring case wins; null comes back for no match or an
                // unset array.
                return f.FirstOrDefault(x => string.Equals(x.NodeType, key, System.StringComparison.OrdinalIgnoreCase));
            }
        }
    }
}
