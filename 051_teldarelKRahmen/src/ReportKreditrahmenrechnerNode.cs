/*
 * Print-only node that draws the ReportKreditrahmen table; SetData hands the node's document to
 * the table before rendering.
 */
using Evdavik.BaseCtrl;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;

namespace teldarel.KRahmen
{
    [NodeAttribute("ReportKRahmen", "Report Kreditrahmen-Rechner")]
    [HelpAttribute("RA6.html")]
    public class ReportKreditrahmenrechnerNode : PrintableRenderedNode
    {
        public ReportKreditrahmenrechnerNode()
        {
        }

        public override Paragraph CreateRenderInfo(bool printing)
        {
            return new Paragraph(new ReportKreditrahmen(), this);
        }

        /// <summary>
        /// Assumes the paragraph's first element is the ReportKreditrahmen created in
        /// CreateRenderInfo.
        /// </summary>
        public override void SetData(Paragraph ri)
        {
            ((ReportKreditrahmen)ri[0]).SetData(m_document);
        }
    }
}
