/*
 * Form node that edits the SuP data. The form is created on the first control() call, the data
 * wrapper is rebuilt each time a document is set, and ToForm binds the wrapped content to the
 * form's binding source.
 */
using Evdavik;
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using System.Windows.Forms;

namespace norlebex.Bonitaet
{
    [Node("SupData", "SuP")]
    public class SuPNode : FormNode
    {
        protected FormSup m_form;
        protected SafeWrap<SuPData> m_data;
        public override Control control()
        {
            return m_form ?? (m_form = new FormSup());
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            m_data = BonitaetExtension.SuP.Wrap(m_document);
        }

        public override void ToForm()
        {
            base.ToForm();
            // Makes sure m_form exists before binding. ToForm relies on OnSetDocument having set
            // m_data first.
            control();
            m_form.bindingSource1.DataSource = m_data.Content;
        }
    }
}
