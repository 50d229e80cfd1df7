/*
 * Labels and formats result positions that belong to risk factors. A name such as "ID_Suffix" is
 * split at its last underscore, and the part before it is looked up among the document's
 * risk-factor definitions. The class also suggests a display tree with one plan-assumption entry
 * and one wildcard entry per factor.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Framework.Simulation;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
    public class RFResultLabel : IResultPositionLabel
    {
        private RFDefinitions m_rfdoc;

        public RFResultLabel(IReadonlyDoc doc)
        {
            m_rfdoc = new RFDefinitions(doc);
        }

        public INumberFormat<double> PositionFormatter(string name, FormatGrading grading)
        {
            // Names that do not map to a known risk factor return null, leaving the formatting to
            // other labelers.
            if(FindRF(name, out string subname) == null)
            {
                return null;
            }

            // Computed grading uses currency format N; any other grading uses N2.
            return grading == FormatGrading.Computed ? teldarel.common.currency.N : teldarel.common.currency.N2;
        }

        public numberstyle PositionStyle(string name)
        {
            return numberstyle.Custom;
        }

        public string PositionLabel(string name, FormatGrading grading)
        {
            var rfref = FindRF(name, out string subname);

            if (rfref == null)
            {
                return null;
            }

            // Example: "Zins_A" yields the factor label followed by ".A", and "Zins_X" yields the
            // bare label.
            return rfref.label + subname;
        }

        /// <summary>
        /// The name is split at the last underscore, so "A_B_C" gives id "A_B" and subname ".C".
        /// The suffix "X" maps to an empty subname. Without an underscore the result is null, and
        /// so is subname.
        /// </summary>
        private ITSDef FindRF(string name, out string subname)
        {
            subname = null;
            int p = name.LastIndexOf('_');
            if (p < 0)
            {
                return null;
            }
            string id = name.Substring(0, p);
            subname = "." + name.Substring(p + 1);
            if (subname == ".X")
            {
                subname = string.Empty;
            }
            // The id is compared exactly and case-sensitively, and the first matching definition
            // wins.
            return m_rfdoc.All.FirstOrDefault(x => x.ID.Equals(id));
        }

        /// <summary>
        /// Yields one root, "Risikofaktoren". Its first child is the plan-assumption group holding
        /// a "Plan_&lt;ID&gt;" entry per factor, followed by one "&lt;ID&gt;.*" entry per factor.
        /// </summary>
        public IEnumerable<IDisplayPosition> SuggestedStructure()
        {
            var plan = new PositionList.DisplayPosition("RFPlanAnnahme", "Risikofaktor Planannahmen");
            var rfs = new PositionList.DisplayPosition("Risikofaktoren", "Risikofaktoren");
            rfs.AddChildren(plan);
            foreach (var r in m_rfdoc.All)
            {
                plan.AddChildren(new PositionList.DisplayPosition("Plan_" + r.ID, "Planannahme "+r.label));
                rfs.AddChildren(new PositionList.DisplayPosition(r.ID + ".*", r.label + "."));
            }

            yield return rfs;
        }

    }
}
