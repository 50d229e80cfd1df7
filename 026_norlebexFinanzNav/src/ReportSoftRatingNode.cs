/*
 * Shows the soft-fact rating as a printable report. A title starts a new page and is followed by a
 * renderer fed with the document's RN.SoftFacts answers. The node is hidden when the rating
 * section is disabled.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Nodes;
using Evdavik.Documents;
using Evdavik.Render;
// (unused) using Action=Evdavik.Actions.Action;
using Evdavik.Elements.Table;

namespace norlebex.FinanzNav
{
    [Evdavik.Infrastructure.Attributes.Node("RNSoftRating","Soft-Rating")]
    public class ReportSoftRatingNode : PrintableRenderedNode
    {
        private FastWrap<SoftFacts> r;
        
        public ReportSoftRatingNode() 
        {
            if (teldarel.data.GewichteFinanzrating.CurrentInstance.DisableRatingSection)
                SetAttribute("Hidden", true);
        }

        public override Control control()
        {
            base.control();
            Form.BackgroundImage = null;
            Form.BackColor = System.Drawing.Color.White;
            return Form;
        }
        
        public override Paragraph CreateRenderInfo(bool printing)
        {
            var head = new LabelRenderInfo(TableStyles.Title);
            head.ForcePageBreakBefore = true;

            var stuff = new RenderSoftrating();
            // Whenever the renderer signals an internal change, the whole form is rendered again.
            stuff.InternalUpdate +=  new RenderSoftrating.InternalUpdateEventHandler(OnInternalUpdate);

            return new Paragraph(new RenderInfo[] { head, stuff }, this);
        }
  
        protected void OnInternalUpdate()
        {
            Form.render();
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            // RN.SoftFacts is the document member that SFExtension registers.
            r = new FastWrap<SoftFacts>(m_document, "RN.SoftFacts");
        }

        public override void SetData(Paragraph ri)
        {
            ((LabelRenderInfo)ri[0]).text = "Soft-Rating";
            ((RenderSoftrating)ri[1]).SetData(r.Content, Document);
        }
    }


}
