/*
 * Abstract FormNode base for printable nodes; it only forwards both constructors.
 */
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.Nodes
{
    /// <summary>
    /// base implementation for printable nodes
    /// </summary>
    public abstract class PrintableNode : FormNode
    {

        protected PrintableNode() : base()
        {
        }

        protected PrintableNode(string text, int image, IDocument doc)
            : base(text, image, doc)
        {
        }
    }
}
