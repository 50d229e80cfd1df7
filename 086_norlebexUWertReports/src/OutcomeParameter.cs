/*
 * Builds two parameter tables for the WACC reports. Each class sets its context key and then fills
 * itself from the document and the Formulas object in its constructor. OutcomeReportWACCParameter
 * lists general settings. OutcomeReportBewertungsparameterWACC lists the valuation object (result
 * and risk positions, tax rates) and then the valuation subject (risk measure, target rating,
 * diversification, personal tax). Some rows appear only when the model's result reference or a
 * parameter flag asks for them, so row counts differ between documents.
 */
using teldarel;
using teldarel.data;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.DropZone;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Render;
// using Evdavik.Rendering;
using Evdavik.Sim;
// using Evdavik.Sim.Filter;
using System.Windows.Forms.DataVisualization.Charting;
using Evdavik.Documents;


using SimOptions = Evdavik.Aggr.SimOptions;
namespace norlebex.UWert.Reports
{
    public class OutcomeReportWACCParameter : OutcomeReportDefinition
    {
        public OutcomeReportWACCParameter(UWDocument doc, Formulas f)
            :base()
        {
            // The context key is set before Fill runs, so it is already in place when the rows are
            // added.
            context = "WACC2a";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, Formulas f)
        {
            Add(new HeaderLine("Parameter"));
            Add("RLZ", doc.UWParameter.rlz);
            Add("Dauer", doc.UWParameter.Dauer);
            // A WACC object is built here only to read its TypText, using the formula's mix and
            // the number of plan periods.
            Add("WACCTyp", WACC.CreateWACC(doc, f.mix, doc.UWParameter, doc.Wachstum, doc.Planungen.Length).TypText);
            Add("usepensionskosten", doc.UWParameter.usepensionskosten ? "ja" : "nein");
            Add("ZinskorrekturWACC", doc.UWParameter.ZinskorrekturWACC);
        }
    }

    public class OutcomeReportBewertungsparameterWACC : OutcomeReportDefinition
    {
        public OutcomeReportBewertungsparameterWACC(UWDocument doc, Formulas f)
        {
            context = "WACC2b";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, Formulas f)
        {
            Add(new HeaderLine("Bewertungsparameter"));
            Add(new HeaderLine2("Bewertungsobjekt"));
            Add("Ergebnisposition", CulturePositionLabel.GetLabel(doc.UWParameter.ergebnisbezug));
            Add("Risikoposition", CulturePositionLabel.GetLabel(doc.UWParameter.risikobezug));
            Add("langfristigerUnternehmenssteuersatz", doc.UWParameter.Steuersatz2);
            // f.Modell must be a UWRisikozuschlag that is also a UWDCF, or this double cast throws
            // InvalidCastException.
            Ergebnisbezug result1 = ((UWDCF)((UWRisikozuschlag)f.Modell)).Ergebnisbezug;
            // The base tax rate row appears only when the result reference is taxed.
            if (!result1.OhneSteuer)
            {
                Add("steuersatz0", doc.UWParameter.steuersatz0);
            }
            // The second tax rate row is listed only when OhneNBV is set on the result reference.
            if (result1.OhneNBV)
            {
                Add("steuersatz0b", doc.UWParameter.steuersatz0b);
            }
            Add(new HeaderLine2("Bewertungssubjekt"));
            Add("RisikomassBezugNiveau", doc.UWParameter.Risikomass, doc.UWParameter.ergebnisbezug, doc.UWParameter.Niveau);
            teldarel.data.RatingScale classifier = teldarel.MJPlanung.FinanzratingFunction.rconstants.Scale(SimOptions.RisikoOptions().scalename);
            // The scale classifies the complement of the confidence level: Niveau 0.99 is
            // classified as 0.01. When no class matches, the ?. operator passes null as the value.
            Add("Zielrating", classifier.Classify(1.0 - doc.UWParameter.Niveau)?.rating);
            // The complement of the stored factor is shown: a stored 0.2 is listed as 0.8.
            Add("Diversifikationsfaktor", 1.0 - doc.UWParameter.Diversifikationsfaktor);
            // The static UsePslSteuer switch decides whether personal tax rows appear at all. The
            // rate row is added only when personal tax is also enabled for this document.
            if (UnternehmenswertParameter.UsePslSteuer)
            {
                Add("UsePslSteuer", doc.UWParameter.PersoenlicheSteuer.Enabled?"ja":"nein");
                if (doc.UWParameter.PersoenlicheSteuer.Enabled)
                {
                    Add("PslSteuersatz", doc.UWParameter.PersoenlicheSteuer.PslSteuer);
                }
            }
        }
    }
}
