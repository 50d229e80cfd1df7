/*
 * Form node for the simple risk-factor definition view. Once a document is set, it wraps the
 * document's factor inventory and definitions; ToForm loads them into a lazily created form and
 * then restores a current row.
 */
using System;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
    [NodeAttribute("RFDefinitionSimple", "Risikofaktoren-Definiton-Simple")]
    public class RisikoFaktorenNodeSimple : FormNode
    {
        protected FormRFDefinitionSimple m_form;
        protected FastWrap<Faktoreninventar> m_fi;
        private RFDefinitions m_rfdoc;

        public override Control control()
        {
            return Form;
        }

        protected FormRFDefinitionSimple Form
        {
            get
            {
                // The form is created on first access and reused afterwards.
                return m_form ??= new FormRFDefinitionSimple();
            }
        }
        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            // ToForm reads these fields, so a document must be set before it runs.
            m_fi = RF.RFI.Wrap((IDoc)m_document);
            m_rfdoc = new RFDefinitions(m_document);
        }

        public override void ToForm()
        {
            base.ToForm();
            Form.SetData(m_fi.Content, m_rfdoc.All);
            // Without a current row, the first row is selected. Otherwise the row at the same
            // index is selected again after SetData has reloaded the data.
            if (Form.GetCurrentRow() == null)
            {
                Form.SetCurrentRow(0);
            }
            else
            {
                Form.SetCurrentRow(Form.GetCurrentRow().Index);
            }
        }
    }
}
