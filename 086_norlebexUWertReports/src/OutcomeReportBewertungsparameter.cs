// using Evdavik.Infrastructure.Extensions;
// using Evdavik.Infrastructure.Language;
// using Evdavik.Infrastructure.Tables;
using Evdavik.Render;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
// using teldarel.xirr;
using teldarel.MJPlanung;
using teldarel.data;
// using teldarel.Bewertung;

namespace norlebex.UWert.Reports
{
    /// <summary>
    /// Lists the valuation parameters in two parts: the tax rates of the valued object, then the
    /// risk settings of the valuing subject.
    /// </summary>
    public class OutcomeReportBewertungsparameter : OutcomeReportDefinition
    {
        public OutcomeReportBewertungsparameter(UWDocument doc, Formulas f)
        {
            this.context = "Variationskoeffizient2b";

            Fill(doc, f);
        }

        public void Fill(UWDocument doc, Formulas f)
        {
            Add(new HeaderLine("Bewertungsparameter"));

            Add(new HeaderLine2("Bewertungsobjekt"));
            Add("Ergebnisposition", CulturePositionLabel.GetLabel(doc.UWParameter.ergebnisbezug));
            Add("langfristigerUnternehmenssteuersatz", doc.UWParameter.Steuersatz2);
            Add("steuersatz0", doc.UWParameter.steuersatz0);
            Add("steuersatz0b", doc.UWParameter.steuersatz0b);


            Add(new HeaderLine2("Bewertungssubjekt"));
            // The risk measure is added with the result basis and the confidence level as
            // supporting values.
            Add("RisikomassBezugNiveau", doc.UWParameter.Risikomass, doc.UWParameter.ergebnisbezug, doc.UWParameter.Niveau);
            var scet = FinanzratingFunction.rconstants.Scale(Evdavik.Aggr.SimOptions.RisikoOptions().scalename);
            // The target rating classifies the complement of the confidence level on the
            // configured scale, so a level of 0.99 is classified as 0.01. If Classify returns
            // null, ?. passes a null rating to Add.
            Add("Zielrating", scet.Classify(1.0 - doc.UWParameter.Niveau)?.rating);
            // Both branches report the diversification factor as its complement, so a stored 0.3
            // shows as 0.7. Only when UsePslSteuer is set are the personal-tax switch
            // ("ja"/"nein") and, if it is enabled, its rate added as well.
            if (UnternehmenswertParameter.UsePslSteuer)
            {
                Add("Diversifikationsfaktor", 1.0 - doc.UWParameter.Diversifikationsfaktor);
                Add("UsePslSteuer", doc.UWParameter.PersoenlicheSteuer.Enabled ? "ja" : "nein");
                if (doc.UWParameter.PersoenlicheSteuer.Enabled) {Add("PslSteuersatz", doc.UWParameter.PersoenlicheSteuer.PslSteuer);}
            }
            else
                Add("Diversifikationsfaktor", 1.0 - doc.UWParameter.Diversifikationsfaktor);
        }
    }
}
