/*
 * Builds the SuP report from four renderers in a fixed order: the Bonitaet statement lines from
 * the report configuration, the financial ratio rating, the overall rating grid and the footnote.
 * SetData reaches them by position 0 to 3, so the order added in the constructor must match those
 * indices.
 */
using System;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Elements.Table;
using Evdavik.Algebra;
using Evdavik.Services;
using teldarel;

namespace norlebex.Bonitaet
{
    [Report("SuP", "SuP")]
    public class ReportSuP : Paragraph, IRenderDocument
    {
        public ReportSuP() : base()
        {
            // The constructor throws when the configuration has no "Bonitaet" report definition,
            // so the report cannot be created without it.
            var cfg = Evdavik.Services._AggrServicesExtension.JAConfig(Evdavik.Services._CentralServices.Catalog(Central.Instance));
            if (!cfg.Reports.ContainsKey("Bonitaet"))
            {
                throw new InvalidOperationException(string.Format("Report Definition {0} existiert nicht", "Bonitaet"));
            }
            this.Add(new RenderBonitaetJahresabschluss(cfg.Reports["Bonitaet"].AllLines));
            this.Add(new uprofil.RenderFinanzkennzahlenrating());
            this.Add( new RenderSuPGesamt());
            this.Add(new RenderFootnoteSuP());
        }

        

        /// <summary>
        /// This hides the base SetDocument rather than overriding it. It forwards only to the first
        /// renderer; the others receive the document only in SetData.
        /// </summary>
        public new void SetDocument(IDocument doc)
        {
            (this[0] as RenderBonitaetJahresabschluss).SetDocument(doc);
        }

        public override void SetData(Paragraph ri)
        {
            (this[0] as RenderBonitaetJahresabschluss).SetDocument(ri.Document);
            // Each renderer is given data from the latest actual annual statement, the same one
            // RenderSuPGesamt uses for its own rating.
            var eval = ri.Document.Get( teldarel.data.JA.ISTJAHRESABSCHLUESSE);
            var culture = ri.Document.Culture();
            (this[1] as uprofil.RenderFinanzkennzahlenrating).SetData(new teldarel.data.MehrjahresFinanzrating(teldarel.data.GewichteFinanzrating.CurrentInstance, eval.letzter(), teldarel.MJPlanung.FinanzratingFunction.rconstants.sup()),culture,"");
            (this[2] as RenderSuPGesamt).SetDocument(ri.Document);
            (this[3] as RenderFootnoteSuP).SetDocument(ri.Document);
        }
    }
}
