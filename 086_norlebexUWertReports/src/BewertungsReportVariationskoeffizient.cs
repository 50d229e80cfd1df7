/*
 * Assembles the coefficient-of-variation valuation report. The constructor creates one
 * FormulasVariationskoeffizient from the inherited uw and the mix index, and hands that same
 * instance, together with uw, to every outcome section. Sections are paired into three
 * LineRenderInfo rows. Two single sections and the plausibility section follow, in the order they
 * are added.
 */
using System.Collections.Generic;
using System.Linq;
// using Evdavik.Infrastructure.Extensions;
// using Evdavik.Infrastructure.Language;
// using Evdavik.Infrastructure.Tables;
using Evdavik.Render;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
// using teldarel.xirr;
using teldarel.MJPlanung;
using Evdavik.Properties;
using Evdavik.Documents;
using Evdavik.Infrastructure;

namespace norlebex.UWert.Reports
{
    [Evdavik.Infrastructure.Attributes.ReportAttribute("Bewertungsreport", "Bewertungsreport Variationskoeffizient")]
    public class BewertungsReportVariationskoeffizient : BewertungsReport
    {
        public BewertungsReportVariationskoeffizient(IDocument doc, int mix)
            : base(doc, mix)
        {
            var f = new FormulasVariationskoeffizient(uw, mix);
            List<RenderInfo> l = new List<RenderInfo>();

            l.Add(new RenderOutcomeParameter(new OutcomeReport1(uw, f)));
            l.Add(new RenderOutcomeParameter(new OutcomeReport1b(uw, f)));
            Add(new LineRenderInfo(l.ToArray()));

            // ToArray copies the list into the row, so clearing and refilling l for the next row
            // leaves the earlier row intact.
            l.Clear();
            l.Add(new RenderOutcomeParameter(new OutcomeReportMarktparameter(uw, f)));
            l.Add(new RenderOutcomeParameter(new OutcomeReportBewertungsparameter(uw, f)));
            Add(new LineRenderInfo(l.ToArray()));

            l.Clear();
            l.Add(new RenderOutcomeParameter(new OutcomeReportPlanungsstruktur(uw, f)));
            // The third row pairs the planning-structure section with the chart from CreateChart
            // instead of a second outcome section.
            l.Add(CreateChart());
            Add(new LineRenderInfo(l.ToArray()));

            // These two sections stand alone rather than in a row, and differ in their InnerFrame
            // setting.
            Add(new RenderOutcomeParameter(new OutcomeReport4(uw, f)) { InnerFrame = true });
            Add(new RenderOutcomeParameter(new OutcomeReportVK5(uw, f)) { InnerFrame = false });

            // Plausibilitätsprüfung
            Add(new RenderOutcomeParameter(new OutcomeReportPlausibilitaet(uw, f)));

        }

    }
}
