/*
 * Parent node that is printable only through its children.
 */
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;

namespace Evdavik.Nodes
{
    /// <summary>
    /// simple node with zero, one or more child nodes representing title and/or description
    /// </summary>
    public class PrintableParentNode : PrintableNode
    {
        public PrintableParentNode() : base()
        {
        }

        public override bool Printable(ref string comment)
        {
            // A disabled node returns false and leaves comment unchanged.
            if (!this.disabled)
            {
                bool result = false;
                // Each child gets its own throwaway comment, and the result is true if any child
                // is printable, so a node with no children is never printable.
                for (int i = 0; i < this.Nodes.Count; i++)
                {
                    string nestedcomment = "";
                    result |= ((FormNode)this.Nodes[i]).Printable(ref nestedcomment);
                }
                if (!result && comment!=null ) comment = Evdavik.Services._CentralServices.Translator(Central.Instance) ["NoPrintContent"];
                return result;
            }
            else
            {
                return false;
            }
        }
    }
}
