/*
 * Shows one bündel group per subsidiary document of the holding on a FormBuendel form.
 * OnSetDocument connects the node to the document's holding data and to its alternative-naming
 * member. ToForm then loads the subsidiary documents and names each group by its alternative
 * index. It fills each group with every time-series definition label plus that document's
 * user-defined factor labels.
 */
using System.Collections.Generic;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;
using teldarel.data;
using Evdavik.TimeSeries;

using bgc = Evdavik.Aggr.BuendelManager.InstrumentGroupMember;
namespace norlebex.Holding
{
    // ----------------------------------------------------------------
    /// <summary>
    /// A node for the configuration of several Jahresabschlussvarianten
    /// </summary>
    [NodeAttribute("AlternativeHoldingNode", "Alternativen für Holding")]
    public class AlternativeNode : FormNode
    {
        teldarel.MJPlanung.FormBuendel m_form;
        SafeWrap<HoldingData> m_holding;
        IAlternativeLabel m_names;

        /// <summary>
        /// Default constructor
        /// </summary>
        public AlternativeNode()
        {
        }

        /// <summary>
        /// Creates a new User Control for the document environment  
        /// </summary>
        public override System.Windows.Forms.Control control()
        {
            // Creates the form on the first call and returns the same instance afterwards, so
            // OnSetDocument and ToForm share one form.
            return m_form ?? (m_form = new teldarel.MJPlanung.FormBuendel());
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();

            // Called only for its side effect, so that m_form exists before ToForm calls SetData
            // on it.
            control();
            m_holding = new SafeWrap<HoldingData>(m_document, "VC.Holding");
            m_names = (IAlternativeLabel)m_document[AlternativeNamingDefault.AlternativeNamingMember];
            if (m_names == null)
            {
                m_names = AlternativeNamingDefault.DefaultInstance();
            }
        }

        public override void ToForm()
        {
            var docs = m_holding.Content.Load();
            List<BuendelManager.InstrumentGroup> members = new List<BuendelManager.InstrumentGroup>();
            for (int i = 0; i < docs.Length; i++)
            {
                var doc = docs[i];
                // Index i is the document's position in the affiliate list, so the group name is
                // the label of alternative i.
                var grp = new BuendelManager.InstrumentGroup(m_names.NumberToName(i, FormatGrading.Long));
                foreach (var item in TSSetup.Definitions.All)
                {
                    grp.Add(new bgc(null, item.label, false));
                }
                foreach (var item in doc.RFUserdefined().udfaktoren)
                {
                    grp.Add(new bgc(null, item.label, false));
                }
                members.Add(grp);
            }
            m_form.SetData(members);
            base.ToForm();
        }
    }
}
