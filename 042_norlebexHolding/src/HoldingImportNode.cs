/*
 * Supplies an AffiliateImport form as this node's control and, whenever a document is set, gives
 * that form the HoldingData read from the document's "VC.Holding" member.
 */
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using System.Windows.Forms;

namespace norlebex.Holding
{

    [NodeAttribute("HoldingImport", "HoldingImport")]
    public class HoldingImportNode : FormNode
    {
        AffiliateImport m_form = null;

        public HoldingImportNode() { }


        public override Control control()
        {
            return (m_form ?? (m_form = new AffiliateImport()));
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            var w = new SafeWrap<HoldingData>(m_document, "VC.Holding");
            // Creates the form on first use, so the assignment below never hits a null m_form.
            control();
            m_form.HoldingData = w.Content;

        }


    }
}
