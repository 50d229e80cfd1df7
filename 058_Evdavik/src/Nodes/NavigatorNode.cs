using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes.forms;

namespace Evdavik.Nodes
{
    /// <summary>
    /// initial navigation and quick navigation entry point
    /// applicationprototyp.xml can be used to add Nodes to the initial structure 
    /// </summary>
    [NodeAttribute("Navigator", "Navigationsseite")]
    public class NavigatorNode : FormNode
    {
        public NavigatorNode(string text, int icon, IDocument doc) : base(text, icon, doc)
        {
        }

        public NavigatorNode() : base()
        {
        }

        public override Control control()
        {
            // Every navigator node shares the single Navigator form.
            return Navigator.GetInstance;
        }

        public override void ToForm()
        {
            (this.control() as Navigator).UpdateButtons(this.Nodes);
        }
    }
}
