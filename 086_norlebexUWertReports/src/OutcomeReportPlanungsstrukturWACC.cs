/*
 * Lists the planning structure for the WACC3a context. The years are counted from the first plan's
 * end date: the detailed plan periods (Phase0), the phase-1 growth years with their revenue growth
 * rate, and an open-ended phase 2 with its own growth rate. A final row adds the Macaulay duration
 * computed by the Formulas object.
 */
using System;

namespace norlebex.UWert.Reports
{
    public class OutcomeReportPlanungsstrukturWACC : OutcomeReportDefinition
    {
        public OutcomeReportPlanungsstrukturWACC(UWDocument doc, Formulas f)
            : base()
        {
            context = "WACC3a";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, Formulas f)
        {
            Add(new HeaderLine("Planungsstruktur"));
            DateTime start = doc.Planungen[0].enddate;
            // With 3 plans and start year Y, Phase0 spans Y to Y+2. Phase1, with LaengePhase1 2,
            // spans Y+3 to Y+4, and Phase2 is shown as "ab Y+5".
            Add("Phase0", DateRange(start, start.AddYears(doc.Planungen.Length-1)));
            Add("Phase1", DateRange(start.AddYears(doc.Planungen.Length), start.AddYears(doc.Planungen.Length + doc.Wachstum.LaengePhase1-1)));
            Add("Growth1", doc.Wachstum.WachstumsrateUmsatz1);
            Add("LaengePhase1", doc.Wachstum.LaengePhase1);
            Add("Phase2", string.Format("ab {0:yyyy}", start.AddYears(doc.Planungen.Length + doc.Wachstum.LaengePhase1)));
            Add("Growth2", doc.Wachstum.WachstumsrateUmsatz2);
            Add("Macauly", f.MacaulyDuration());
        }

        protected string DateRange(DateTime begin, DateTime ende)
        {
            // A span that starts and ends in the same year is shown as a single year instead of
            // "Y-Y".
            if (begin == ende)
            {
                return begin.ToString("yyyy");
            }
            else
            {
               return string.Format("{0:yyyy}-{1:yyyy}", begin, ende);
            }
        }
    }
}
