/*
 * Edits the current document's SaniData in a FormZinsstruktur, registered as the interest-rate
 * curve node. The data is wrapped when a document is attached; ToForm loads it into the form and
 * FromForm writes the form back into it.
 */
namespace norlebex.Sanierung.Kredite
{
    using Evdavik.BaseData;
    using Evdavik.Documents;
    using Evdavik.Infrastructure.Attributes;
    using Evdavik.Nodes;
    // using Evdavik.Properties.DocManager;
    using System.Windows.Forms;

    [Node("RFZinsstruktur", "Zinsstrukturkurve")]
    public class ZinsstrukturNode : FormNode
    {
        protected FormZinsstruktur form;
        protected FastWrap<SaniData> m_fi;

        public ZinsstrukturNode()
        {
            this.form = new FormZinsstruktur();
        }

        public override Control control()
        {
            return form;
        }

        public override void FromForm()
        {
            base.FromForm();
            this.form.GetData(this.m_fi.Content);
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            // m_fi is set only here, so a document has to be attached before ToForm or FromForm is
            // called.
            this.m_fi = Sani.Data.Wrap(this.m_document);
        }

        public override void ToForm()
        {
            base.ToForm();
            this.form.SetData(this.m_fi.Content);
        }
    }
}
