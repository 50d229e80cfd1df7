/*
 * Extends OutcomeReport5, whose constructor runs first, with a Risikomenge row. When doc.Sim is
 * set, Fill writes the header, the Wkt rows and an empty spacer row, then one risk quantity per
 * year, then the FillUW rows.
 */
using Evdavik.Algebra;
using Evdavik.Sim;

namespace norlebex.UWert.Reports
{
    public class OutcomeReportVK5 : OutcomeReport5
    {
        public OutcomeReportVK5(UWDocument doc, Formulas f) : base(doc, f)
        {
            context = "Variationskoeffizient5";
            this.Fill(doc, f);
        }
        public  void Fill(UWDocument doc, Formulas f)
        {
            if (doc.Sim != null)
            {
                doc.UWParameter.RealRepresentativePeriod(tvperiod);
                FillHeader();
                FillWkt();

                var line = string.Empty;
                object[] vector = new string[years + 1];
                Add(new OutcomeVector(line, vector));

                var d = Risikomass.CreateRisikomass(doc.UWParameter.Risikomass);

                line = "Risikomenge";
                vector = new object[years + 1];
                // j stops at years while the vector has years + 1 slots, so the last slot stays
                // null, as do years whose simulated result is null. Risikomass, ergebnisbezug and
                // Niveau are passed along with the row.
                for (int j = 0; j < years; j++)
                {
                    var r = doc.Sim.Result[doc.UWParameter.ergebnisbezug, j, f.mix];
                    if (r != null)
                        vector[j] = d.Risikomenge(r, doc.UWParameter.Niveau);
                }
                Add(new OutcomeVector(line, vector,new object[] { doc.UWParameter.Risikomass, doc.UWParameter.ergebnisbezug, doc.UWParameter.Niveau}));
                FillUW();
            }
        }
    }
}
