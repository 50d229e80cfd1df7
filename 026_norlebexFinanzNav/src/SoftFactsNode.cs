/*
 * Navigator node for the soft-facts answers, hidden when the rating section is off. When a
 * document is set, it adds one perspective child per perspective of the catalog definition and
 * passes its document to every child.
 */
using System;
using Evdavik;
using Evdavik.Nodes;
using Evdavik.Documents;
// using Evdavik.Actions;
// using Evdavik.Format;
// (unused) using Action = Evdavik.Actions.Action;
using System.Windows.Forms;
using norlebex.FinanzNav.definition;
using System.Xml.Serialization;

namespace norlebex.FinanzNav
{
    [Evdavik.Infrastructure.Attributes.Node("FNSoftFacts", "Soft_Facts")]
    public class SoftFactsNode : PrintableNavigatorNode
    {
        private FastWrap<SoftFacts> m_data;
        
        public SoftFactsNode() 
        {
            if (teldarel.data.GewichteFinanzrating.CurrentInstance.DisableRatingSection)
                SetAttribute("Hidden", true);
        }    
        
        protected override void OnSetDocument()
        {
        base.OnSetDocument();
        m_data = new FastWrap<SoftFacts>(m_document, "RN.SoftFacts");

        definition.SoftFacts template = SFExtension.SoftFacts;
        if (template != null)
                {
                    // Walking backwards while inserting at position 0 keeps the definition's
                    // order: perspectives A, B, C end up as A, B, C, ahead of any existing
                    // children.
                    for (int i = (template.perspektiven.Length - 1); i >= 0; i--)
                        Nodes.Insert(0, new SoftFactsPerspektiveNode(m_data.Content, template, template.perspektiven[i]));

                    foreach (FormNode n in this.Nodes)
                        n.Document = Document;
                }
        }
        
    }
}
