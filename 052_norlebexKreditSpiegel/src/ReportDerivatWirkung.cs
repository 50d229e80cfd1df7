/*
 * Report node that shows a derivative results table followed by five effect charts. SetData relies
 * on that fixed layout: slot 0 receives the findings and document wrapper, and slots 1 to 5
 * receive period offsets 0 to 4. The charts are titled from the first planning's end year, and the
 * loop count must match the number of charts created.
 */
using norlebex.Divers;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;

namespace norlebex.KreditSpiegel
{
    [NodeAttribute("FNDerivatWirkung", "Instrumenten-Wirkung")]
    public class ReportDerivatWirkung : PrintableRenderedNode
    {
        public override Paragraph CreateRenderInfo(bool printing)
        {
            return new Paragraph(
                new RenderDerivatErgebnisse3(),
                new RenderWirkungsmatrix(), new RenderWirkungsmatrix(), 
                new RenderWirkungsmatrix(), new RenderWirkungsmatrix(),
                new RenderWirkungsmatrix()
            );
        }

        public override void SetData(Paragraph ri)
        {
            var sim = m_document.Findings();
            ((RenderDerivatErgebnisse3)ri[0]).SetData(sim, new RDoc(m_document), 0);
            var firstyear = new RDoc(m_document).planungen[0].enddate.Year;
            for (int i = 0; i < 5; i++)
                ((RenderWirkungsmatrix)ri[i + 1]).setdata(sim, i, firstyear);
        }
    }
}
