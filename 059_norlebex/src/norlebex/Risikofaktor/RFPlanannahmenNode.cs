/*
 * A document node that shows the planning assumptions page. When a document is attached, it keeps
 * wrappers for the document's plan matrix and its planned annual statements. ToForm then passes
 * the contents of both to the form. Because ToForm reads from those wrappers, OnSetDocument must
 * have run first.
 */
using System.Windows.Forms;

using norlebex.Risikofaktor;
using norlebex.Risiken;
using teldarel.data;

using Evdavik.Destiny;
using Evdavik.Matrix;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Documents;

namespace norlebex.Risikofaktor 
{
    [Node("RFPlanannahmen", "Planannahmen")]
    public class RFPlanannahmenNode : FormNode
    {
        protected FastWrap<SparseMatrix> m_matrix;
        protected FastWrap<Jahresabschluesse> m_planjahre;
        protected RFPlanannahmen m_form = null;

        public RFPlanannahmenNode(): base() { }

        public override Control control() { return Form; }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            // Only the wrapper is stored here, and its Content is read later in ToForm.
            m_matrix = RF.Plan.Wrap(m_document);
            m_planjahre = JA.PLANJAHRESABSCHLUESSE.Wrap(m_document);
        }

        protected RFPlanannahmen Form
        {
            // The form is created on first use, so control() and ToForm always work with the same
            // instance.
            get { return m_form ?? (m_form = new RFPlanannahmen()); }
        }

        public override void ToForm()
        {
            base.ToForm();
            Form.SetData(m_planjahre.Content, m_matrix.Content);
        }
    }
}
