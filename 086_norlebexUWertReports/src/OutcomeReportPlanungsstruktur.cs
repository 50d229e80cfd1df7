/*
 * Describes the planning horizon in years counted from the end date of the first plan: the
 * detailed-plan phase, a first growth phase of LaengePhase1 years and an open-ended second phase,
 * each with its revenue growth rate. It also adds the representative period and the Macaulay
 * duration from the formula object. DateRange prints a single year when both ends coincide and a
 * from-to range otherwise.
 */
using System;
// using Evdavik.Infrastructure.Extensions;
// using Evdavik.Infrastructure.Language;
// using Evdavik.Infrastructure.Tables;
using Evdavik.Render;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
// using teldarel.xirr;
// using ESAE;
using teldarel.MJPlanung;

namespace norlebex.UWert.Reports
{
    public class OutcomeReportPlanungsstruktur : OutcomeReportDefinition
    {
        public OutcomeReportPlanungsstruktur(UWDocument doc, Formulas f)
        {

            this.context = "Variationskoeffizient3a";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, Formulas f)
        {

            Add(new HeaderLine("Planungsstruktur"));
            // With 3 plans and a LaengePhase1 of 5, Phase0 spans years i to i+2, Phase1 spans i+3
            // to i+7, and Phase2 starts at i+8.
            var i = doc.Planungen[0].enddate;
            Add("Phase0", DateRange(i, i.AddYears(doc.Planungen.Length - 1)));
            Add("Phase1", DateRange(i.AddYears(doc.Planungen.Length), i.AddYears(doc.Planungen.Length + doc.Wachstum.LaengePhase1 - 1)));
            Add("Growth1", doc.Wachstum.WachstumsrateUmsatz1);
            Add("LaengePhase1", doc.Wachstum.LaengePhase1);
            Add("Phase2", String.Format("ab {0:yyyy}", i.AddYears(doc.Planungen.Length + doc.Wachstum.LaengePhase1)));
            Add("Growth2", doc.Wachstum.WachstumsrateUmsatz2);
            Add("RepraesentativePeriode", i.AddYears(doc.UWParameter.RealRepresentativePeriod(f.tvperiod)).ToString("yyyy"));
            Add("Macauly", f.MacaulyDuration());
        }

        protected string DateRange(DateTime begin, DateTime ende)
        {
            if (begin == ende)
                return begin.ToString("yyyy");
            else
                return String.Format("{0:yyyy}-{1:yyyy}", begin, ende);
        }

    }
}
