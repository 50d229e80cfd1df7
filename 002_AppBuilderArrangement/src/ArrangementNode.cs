/*
 * Copies a facility node's type, category, description and switches into a form serialized as a
 * Node element with Switch children.
 */
using Evdavik.Infrastructure.Descriptors;
using System.Linq;
using System.Xml.Serialization;
using AppBuilder.Facility;
using System.Diagnostics;

namespace AppBuilder.Arrangement
{
    [XmlType("Node")]
    [DebuggerDisplay("ArrangementNode {NodeType} {Category} {Description}")]
    public class ArrangementNode
    {
        [XmlElement("Switch")]
        public ArrangementSwitch[] switches;

        [XmlAttribute]
        public string NodeType;

        [XmlAttribute]
        public string Category;

        [XmlAttribute]
        public string Description;


        public ArrangementNode() 
        {}
        public ArrangementNode(FacilityNode fn)
        {
            Category = fn.Category;
            NodeType = fn.NodeType;
            Description = fn.node.Description;

            // Node switches use the FacilityNodeSwitch constructor of ArrangementSwitch, which
            // leaves Category null and Native false.
            switches = fn.switches.Select(x => new ArrangementSwitch(x)).ToArray();
        }
    }
}
