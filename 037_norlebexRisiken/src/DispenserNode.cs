/*
 * Shows the document's dispenser votes in a DispenserControl. The document member is wrapped when
 * the document is set, and ToForm hands the document, frame name and votes to the control before
 * it loads its data.
 */
using System.Windows.Forms;

using Evdavik.Documents;
using Evdavik.Destiny;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Aggr;

namespace norlebex.Risiken
{
    [Evdavik.Infrastructure.Attributes.NodeAttribute("Dispenser", "Zufallszahlen Vorgabe")]
    public class DispenserNode : FormNode
    {
        DispenserControl m_form;

        SafeWrap<Voting> m_voting;


        public override Control control()
        {
            // Created once on first request; ToForm uses m_form directly, so this must run before
            // ToForm.
            return m_form ?? (m_form = new DispenserControl());
        }

        /// <summary>
        /// Always the default frame name; assignments are ignored.
        /// </summary>
        public string FrameName
        {
            get
            {
                return SimulationFrame.DefaultStringName;
            }
            set
            { }
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();

            m_voting = new SafeWrap<Voting>(m_document, "Evdavik.Dispenser");
        }

        public override void ToForm()
        {
            base.ToForm();
            m_form.Document = Document;
            m_form.Frame = FrameName;
            m_form.Voting = m_voting.Content;
            m_form.SetData();
        }
    }
}
