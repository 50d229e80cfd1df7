/*
 * Form node that shows the risk-factor overview. Once a document is set, it wraps the document's
 * factor inventory and reads its risk-factor definitions; ToForm passes both to a lazily created
 * overview form.
 */
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
    [NodeAttribute("RFOverview", "Risikofaktoren-Übersicht")]
    public class RFOverviewNodeNode : FormNode
    {
        protected FormRFOverview m_form;
        protected FastWrap<Faktoreninventar> m_fi;
        protected RFDefinitions m_rfdoc;

        public override Control control()
        {
            return Form;
        }

        protected FormRFOverview Form
        {
            get
            {
                // The form is created on first access and reused afterwards.
                return m_form ??= new FormRFOverview();
            }
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            // ToForm reads these fields, so it relies on a document having been set before it
            // runs.
            m_fi = RF.RFI.Wrap((IDoc)m_document);
            m_rfdoc = new RFDefinitions(m_document);
        }

        public override void ToForm()
        {
            base.ToForm();

            Form.SetData(m_fi.Content, m_rfdoc.All);
        }
    }
}
