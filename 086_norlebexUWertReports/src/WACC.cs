/*
 * Assembles the WACC valuation report and its first panels. The report constructor creates one
 * FormulasWACC object and passes it, with the document, to each panel. The layout matches the SAQ
 * report: three lines of paired panels, then panels 4 and 5 without an inner frame, then the
 * plausibility panel. Panel 1 shows the weighted discount rate where SAQ shows a risk price, and
 * classifies the average default probability into a rating.
 */
using System.Collections.Generic;
using System.Linq;
// using Evdavik.Communication;
using Evdavik.Aggr;
using Evdavik.Render;
// using Evdavik_Communication;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Documents;
using Evdavik.DropZone;
// using Evdavik.Scripting;
using Evdavik.Infrastructure.Attributes;

using SimOptions = Evdavik.Aggr.SimOptions;
namespace norlebex.UWert.Reports
{
    [Report("BewertungsreportWACC", "Bewertungsreport WACC")]
    public class BewertungsReportWACC : BewertungsReport
    {
        public BewertungsReportWACC(IDocument doc, int mix) : base(doc, mix)
        {
            FormulasWACC f = new FormulasWACC(uw, mix);
            List<RenderInfo> list = new List<RenderInfo>();
            list.Add(new RenderOutcomeParameter(new OutcomeReport1WACC(uw, f)));
            list.Add(new RenderOutcomeParameter(new OutcomeReport1b(uw, f)));
            Add(new LineRenderInfo(list.ToArray()));
            list.Clear();
            list.Add(new RenderOutcomeParameter(new OutcomeReportWACCParameter(uw, f)));
            list.Add(new RenderOutcomeParameter(new OutcomeReportBewertungsparameterWACC(uw, f)));
            Add(new LineRenderInfo(list.ToArray()));
            list.Clear();
            list.Add(new RenderOutcomeParameter(new OutcomeReportPlanungsstrukturWACC(uw, f)));
            list.Add(CreateChart());
            Add(new LineRenderInfo(list.ToArray()));
            Add(new RenderOutcomeParameter(new OutcomeReportWACC4(uw, f)) { InnerFrame = false });
            Add(new RenderOutcomeParameter(new OutcomeReportWACC5(uw, f)) { InnerFrame = false });
            Add(new RenderOutcomeParameter(new OutcomeReportPlausibilitaet(uw, f)));
        }
    }
    /// <summary>
    /// Ergebnisreport Nr.1
    /// </summary>
    public class OutcomeReport1WACC : OutcomeReportDefinition
    {
        public OutcomeReport1WACC(UWDocument doc, FormulasWACC f)
        {
            context = "WACC1";
            Fill(doc, f);
        }

        public void Fill(UWDocument doc, FormulasWACC f)
        {
            Add(new HeaderLine("Wichtige Ergebnisse auf einen Blick"));
            Add("stichtag", doc.UWParameter.stichtag);
            Add("FunSzB", f.uf.FundamentalerWertStichtag());
            // The weighted cost of capital comes from Diskontierungssatz of the shared formulas
            // object.
            Add("gewKK", f.Diskontierungssatz());
            Add("Mehrjahresrisikomenge", f.Risikomenge.MehrjahresRisikomenge(f.tvperiod));
            Add("KumAusfallBisTV", f.PDkum, f.PDkumlabel);
            Add("DJAusfallBisTV", f.AverageDefault());
            var scale = teldarel.MJPlanung.FinanzratingFunction.rconstants.Scale(SimOptions.RisikoOptions().scalename);
            // If Classify returns null, the ?. operator passes a null rating to Add.
            Add("angemessenesRating", scale.Classify(f.AverageDefault())?.rating);
        }
    }

    /// <summary>
    /// Outcome-Report Nr.2
    /// </summary>
    public class OutcomeReport2WACC : OutcomeReportDefinition
    {
        public OutcomeReport2WACC(UWDocument doc, FormulasWACC f)
        {
            context = "WACC2";
            Fill(doc, f);
        }

        /// <summary>
        /// Adds only the header row; no parameter rows follow it.
        /// </summary>
        public void Fill(UWDocument doc, FormulasWACC f)
        {
            Add(new HeaderLine("WACC-Parameter"));
        }
    }
}
