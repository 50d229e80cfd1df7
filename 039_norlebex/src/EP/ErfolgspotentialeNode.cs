/*
 * Navigator node that groups the questionnaire. It holds one child per perspective followed by the
 * overview chart node, and the children are chained so each perspective's Proceed points to the
 * node after it. Setting its document passes the document on to every child.
 */
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;
using System.Windows.Forms;
using teldarel.data;
using teldarel.data.erfolgspotentiale.definition;

namespace norlebex.EP
{
    [Help("U15.html")]
    [Node("TELDAREL.Erfolgspotentiale", "Erfolgspotentiale Übersicht")]
    public class ErfolgspotentialeNode : PrintableNavigatorNode
    {
        public ErfolgspotentialeNode()
        {
            NodeName = "TELDAREL.Erfolgspotentiale";
            SetAttribute("PreferedPosition", "BANKENRATING,BRANCHENRATING,+UProfil");
            var def = EPExtension.QCDefinition;
            FormNode result = new ErfolgspotentialeResultChartNode() { Text = Central.Instance.Translator()["EP.Overview"] };
            // The overview goes in first, so the perspective nodes inserted in front of it end up
            // before it.
            Nodes.Insert(0, result);

            if (def != null)
            {
                // Walking backwards and inserting at index 0 yields the order perspective 0 to
                // n-1, then the overview. At each step Nodes[0] is the node that will follow, so
                // the last perspective proceeds to the overview.
                for (var i = def.perspektiven.Length -1; i >=0; i--)
                {
                    var f = new ErfolgspotentialePerspektiveNode(def, def.perspektiven[i]) { Overview = result };
                    if (Nodes.Count > 0) f.Proceed = Nodes[0];
                    // The first perspective gets U16.html, the second U17.html, and so on.
                    f.helppage = string.Format("U{0}.html", i+16);
                    Nodes.Insert(0, f);
                }
            }
            m_titeltext = 14;
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            // Every child, including the overview, shares this node's document.
            foreach (FormNode n in Nodes) n.Document = m_document;
        }
    }
}
