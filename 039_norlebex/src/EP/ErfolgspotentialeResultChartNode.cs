/*
 * Shows a print-ready report of the Erfolgspotential rating, with white on-screen background.
 * CreateRenderInfo builds five landscape render blocks in a fixed order: title, spider chart,
 * strengths and weaknesses, plausibility check, and notes. SetData later fills them by position
 * from the document's Erfolgspotential and Risikoinventar, so the two methods must keep the same
 * order.
 */
using System.Windows.Forms;
using System;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using Evdavik.Properties;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using norlebex.Risiken;
using teldarel.data.erfolgspotentiale;
using teldarel.data;

namespace norlebex.EP {
    [Help("U20.html")]
    [Node("EPRATING", "Report Erfolgspotentialrating")]
    public class ErfolgspotentialeResultChartNode : PrintableRenderedNode {
        #region constructors
        /// <summary>
        /// Allgemeiner Darstellungsknoten
        /// </summary>
        public ErfolgspotentialeResultChartNode() : base() { }
        #endregion
        #region overridden
        public override System.Windows.Forms.Control control() {
            base.control();
            Form.BackColor = System.Drawing.Color.White;
            return Form;
        }
        #region PrintableNode
        /// <summary>
        /// The title is forced onto a new page. The array order (0 title, 1 spider, 2
        /// strengths/weaknesses, 3 plausibility, 4 notes) is the order SetData casts by index, so
        /// reordering here breaks those casts.
        /// </summary>
        public override Paragraph CreateRenderInfo(bool printing) {
            RenderInfo ri = new LabelRenderInfo(Evdavik.Elements.Table.TableStyles.Title) { ForcePageBreakBefore = true },
                spider = new SpiderRenderInfo(EPExtension.QCDefinition, false),
                ss = new SSRenderInfo(),
                plausi = new PlausibelRenderInfo(),
                notizen = new RenderEPNotizen();
            foreach (RenderInfo r in new RenderInfo[] { ri, spider, ss, plausi, notizen })
                r.Landscape = true;
            return new Paragraph(new RenderInfo[] { ri, spider, ss, plausi, notizen}, this);
        }
        public override TableRenderInfo[] GetTables() { return null; }
        public override Boolean IsTableSelected() { return false; }
        #endregion
        #region TBO
        /// <summary>
        /// Printing is never blocked. When the caller passes a non-null comment and the
        /// Erfolgspotential is not full, the comment is replaced by the translated incomplete
        /// notice.
        /// </summary>
        public override Boolean Printable(ref String comment) {
            if (comment != null & !m_document.Get<Erfolgspotential>(UP.EP).IsFull())
                comment = _CentralServices.Translator(Central.Instance)["BB.Incomplete"];
            return true;
        }
        /// <summary>
        /// Fills the paragraph built by CreateRenderInfo. The plausibility block combines the
        /// Erfolgspotential with the Risikoinventar under the same QC definition that the spider
        /// chart uses.
        /// </summary>
        public override void SetData(Paragraph ri) {
            Erfolgspotential ep = m_document.Get<Erfolgspotential>(UP.EP);
            Risikoinventar ri2 = m_document.Get<Risikoinventar>(RI.Risikoinventar);
            ((LabelRenderInfo)ri[0]).text = _CentralServices.Translator(Central.Instance)["EP.Node"];
            ((SpiderRenderInfo)ri[1]).SetData(ep);
            ((SSRenderInfo)ri[2]).SetData(ep.StaerkenSchwaechenItems());
            ((PlausibelRenderInfo)ri[3]).SetData(MikroSimulationService.plausibel(ep, ri2, EPExtension.QCDefinition));
            ((RenderEPNotizen)ri[4]).SetData(ep);
        }
        #endregion
        #endregion

    }
}
