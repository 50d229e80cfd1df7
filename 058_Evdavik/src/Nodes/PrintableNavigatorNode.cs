/*
 * A printable parent node whose page is the shared Navigator instance. Whenever data is shown or
 * previewed, the navigator's buttons are rebuilt from this node's children. BigIcon, as a public
 * property, can be set by an AppNode switch of the same name.
 */
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes.forms;

namespace Evdavik.Nodes
{
    /// <summary>
    /// node with childnodes that can be printed or serve for navigation to child nodes
    /// </summary>
    [NodeAttribute("PrintableNavigator", "Druckbare Navigationsseite", Category = "Generic")]

    public class PrintableNavigatorNode : PrintableParentNode
    {
        /// <summary>
        /// large icon
        /// </summary>
        [NodeSwitch("Großes Icon")]
        public System.Drawing.Image BigIcon
        {
            get;
            set;
        }

        public PrintableNavigatorNode() : base()
        {
        }

        public override Control control()
        {
            return Navigator.GetInstance;
        }

        public override void ToForm()
        {
            // The base step runs the transferer only when one is set; the buttons are refreshed
            // either way.
            base.ToForm();
            UpdateButtons();
        }

        public override void ToPreview()
        {
            UpdateButtons();
        }

        protected void UpdateButtons()
        {
            Control ctrl = this.control();
            // The type check makes an override of control() that returns another control skip the
            // update.
            if (ctrl is Navigator)
                ((Navigator)ctrl).UpdateButtons(this.Nodes);
        }
    }
}
