using System.Linq;
using System.Windows.Forms;

using norlebex.Risikofaktor;
using norlebex.Risiken;
using Evdavik.TimeSeries;

using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Risikofaktor 
{
    /// <summary>
    /// Node for the user-defined risk factor screen; its form is built lazily on first access.
    /// </summary>
    [Node("RFUserDefined", "Anwenderdefinierte Risikofaktoren")]
    public class RFUserDefinedNode : FormNode
    {
        protected RFUserDefined m_form = null;

        public RFUserDefinedNode(): base() { }

        public override Control control() { return Form; }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
        }

        protected RFUserDefined Form
        {
            // Creates the form once and reuses it, so control() and ToForm() always work on the
            // same instance.
            get { return m_form ?? (m_form = new RFUserDefined()); }
        }

        public override void ToForm()
        {
            base.ToForm();
            // The form receives the inventory before the user-defined factors.
            Form.Inventar = Evdavik.Services._RFExtensionMember.RisikofaktorenInventar(m_document);
            Form.Inventar.CurrentSzenario.EnsureCreation(RFSetup.CurrentDefinitions.All); // the defined factors, as the definition page makes them: a formula's labels are theirs
            Form.udfaktoren = Evdavik.Services._RFExtensionMember.RFUserdefined(m_document).udfaktoren;
        }

        /// <summary>Leaving the page ends its new row: the grid is unbound (Mono's bound grid adds a factor whenever its current
        /// cell lands on the last row) and the factors left without an ID are dropped.</summary>
        public override void Deactivate()
        {
            base.Deactivate();
            if (m_form?.udfaktoren is System.ComponentModel.BindingList<RFDef> list)
            {
                m_form.udfaktoren = null;
                foreach (var d in list.Where(d => string.IsNullOrEmpty(d.ID)).ToList()) list.Remove(d);
            }
        }
    }
}
