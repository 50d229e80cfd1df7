/*
 * Builds the frequency grid for the cross-correlation view and hosts that view as a document node.
 * Correlation3DDataService looks up the two chosen results by position, period and alternative and
 * pairs their simulated vectors. Correlation3DNode creates the control on first request and passes
 * the document's findings, labels and settings to it in ToForm.
 */
using System.Windows.Forms;
// using Render;
using Evdavik;
using Evdavik.Aggr;
using static Evdavik.Aggr.PositionList;
using Evdavik.DropZone.Results;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;
using Evdavik.Sim;

namespace CorrChart
{
    /// <summary>
    /// Set all six selection properties before calling CreateData.
    /// </summary>
    public class Correlation3DDataService
    {
        private IROFindings m_sim;
        public Correlation3DDataService(IROFindings sim)
        {
            m_sim = sim;
        }

        public string Position1 { get; set; }
        public string Position2 { get; set; }
        public int Alternative1 { get; set; }
        public int Alternative2 { get; set; }
        public int Period1 { get; set; }
        public int Period2 { get; set; }

        public CrossCorrelationData CreateData()
        {
            SimulatedVector vector1 = null;
            SimulatedVector vector2 = null;
            // A negative first period or first alternative, as from a combo box with nothing
            // selected, skips the lookup and gives null.
            if (Alternative1 >= 0 && Period1 >= 0)
            {
                // The alternative index has bit 30 set before the lookup. A missing result or
                // missing vector becomes null through the null-conditional.
                vector1 = m_sim.Result[Position1, Period1, Alternative1 | 0x40000000]?.SimulatedVector;
                vector2 = m_sim.Result[Position2, Period2, Alternative2 | 0x40000000]?.SimulatedVector;
            }
            // Returns null when either vector is missing. Callers treat null as "nothing to draw".
            if (vector1 == null || vector2 == null)
                return null;
            return new CrossCorrelationData(vector1, vector2);
        }

    }

    [Node("CrossCorrelation", "CrossCorrelation")]
    public class Correlation3DNode : FormNode
    {

        private Correlation3DControl form;

        /// <summary>
        /// Creates the control on the first call and returns that same instance afterwards. ToForm
        /// and GetCopyDataObject use form and need this call to have happened first.
        /// </summary>
        public override Control control()
        {
            return form ?? (form = new Correlation3DControl());
        }

        public override bool Copyable()
        {
            return true;
        }

        public override System.Windows.Forms.DataObject GetCopyDataObject()
        {
            return form.GetCopyDataObject();
        }

        public override void ToForm()
        {

            var findings = m_document.Findings();
            // The enddate of the first entry of PlanJahresabschluesse is passed as the firstyear
            // argument of SetData.
            var nowtime = m_document.PlanJahresabschluesse()[0].enddate;
            form.SetData(findings, nowtime, DefaultResultLabel.Create(m_document), m_document.UserSettings(), new norlebex.Risiken.SupportedResultListGenerator(m_document));
        }
    }


}
