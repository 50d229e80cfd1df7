/*
 * Wraps a FormNode as a page link: the title is the node's current Text, the tooltip is always
 * empty, and opening the link calls the node's Activate.
 */
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using HistNav;

namespace Evdavik.Nodes
{
    /// <summary>
    /// Verlinkung zu einer FormNode
    /// </summary>
    public class NodeLink : IPageLink
    {
        protected FormNode target;

        public string LinkTitle
        {
            get { return target.Text; }
        }

        public string LinkTooltip
        {
            get { return ""; }
        }

        public NodeLink(FormNode target)
        {
            this.target = target;
        }

        public void OpenLink()
        {
            target.Activate();
        }
    }
}
