/*
 * Pairs a node name with an optional owning document, both set only at construction.
 */
namespace Evdavik.Nodes
{
    public class NodeID
    {
        public Evdavik.Documents.IDocument document { get; }

        public string name { get; }

        /// <summary>
        /// Leaves document null.
        /// </summary>
        public NodeID(string name) => this.name = name;

        public NodeID(string name, Evdavik.Documents.IDocument doc)
        {
            this.name = name;
            document = doc;
        }
    }
}
