/*
 * Builds the WACC5 yearly table on top of OutcomeReport5. When a simulation exists, it adds the
 * header and the probability rows from the base class. Then come the yearly one-year and
 * multi-year risk quantities, a blank spacer, the risk quantity per year from the configured risk
 * measure, equity and debt costs, and finally the discounting and enterprise value rows from
 * FillUW.
 */
using teldarel.data;
using Evdavik.Sim;
// using Evdavik.Reports;
// using teldarel.Fgwp;
using Evdavik.Formatting;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.DropZone;
using Evdavik.Render;
// using Evdavik.Rendering;
// using Evdavik.Sim.Filter;

namespace norlebex.UWert.Reports
{
    public class OutcomeReportWACC5 : OutcomeReport5
    {
        public OutcomeReportWACC5(UWDocument doc, FormulasWACC f)
            :base(doc, f)
        {
            context = "WACC5";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, FormulasWACC f)
        {
            // Without a simulation the report keeps no rows.
            if (doc.Sim == null)
            {
                return;
            }
            FillHeader();
            FillWkt();

            Risikomengen risikomenge = f.Risikomenge;
            object[] values = new object[years + 1];
            for (int i = 0; i < years; i++)
            {
                values[i] = risikomenge.EinjahresRisikomenge(i);
            }
            Add(new OutcomeVector("Einjahresrisikomenge", values));
            values = new object[years + 1];
            for (int i = 0; i < years; i++)
            {
                values[i] = risikomenge.MehrjahresRisikomenge(i);
            }
            Add(new OutcomeVector("Mehrjahresrisikomenge", values));

            // A row of empty strings separates the risk quantities from the per-year measure rows.
            Add(new OutcomeVector(string.Empty, new string[years + 1]));
            Risikomass rm = Risikomass.CreateRisikomass(doc.UWParameter.Risikomass);
            values = new object[years + 1];
            for (int i = 0; i < years; i++)
            {
                Evdavik.Sim.Result result = doc.Sim.Result[doc.UWParameter.ergebnisbezug, i, f.mix];
                // Years with no simulation result keep a null cell.
                if (result != null)
                {
                    values[i] = rm.Risikomenge(result, doc.UWParameter.Niveau);
                }
            }
            Add(new OutcomeVector("Risikomenge", values, doc.UWParameter.Risikomass, doc.UWParameter.ergebnisbezug, doc.UWParameter.Niveau));
            
            IEKK eKK = doc.UWParameter.EKK();
            values = new object[years + 1];
            for (int i = 0; i < years; i++)
            {
                values[i] = eKK.Eigenkapitalkosten(new EKKResult(doc.SimResultAlternative(f.mix), i));
            }
            Add(new OutcomeVector("Eigenkapitalkosten", values));

            values = new object[years + 1];
            IFKK fKK = doc.UWParameter.FKK();
            FKKResult fkkResult = null;
            // Debt costs use the plan of year i while plans exist. Later years reuse the last
            // plan's FKKResult, because fkkResult is not reset.
            for (int i = 0; i < years; i++)
            {
                if (i < doc.Planungen.Length)
                {
                    fkkResult = new FKKResult(doc.Planungen[i]);
                }
                values[i] = fKK.Fremdkapitalkosten(fkkResult);
            }
            Add(new OutcomeVector("Fremdkapitalkosten", values));

            // The discounting and value rows come last and use the same years column count.
            FillUW();
        }
    }
}
