/*
 * Shows the overall rating on its own page: a title label followed by a RenderGesamtrating table
 * that reads the soft facts wrapped from the document. OnSetDocument must run before SetData,
 * since r is created there. A grade click in the table raises InternalUpdate, and OnInternalUpdate
 * answers it by re-rendering the form.
 */
using Evdavik;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
// using Evdavik.Values;
using teldarel.data;

namespace norlebex.FinanzNav
{
	[NodeAttribute("FNGesamtrating", "Gesamtrating")]
	public class ReportGesamratingNode : PrintableRenderedNode
	{
		private FastWrap<SoftFacts> r;
		
		override protected void OnSetDocument()
		{            
			base.OnSetDocument();

			r = new FastWrap<SoftFacts>(m_document, "RN.SoftFacts");
        }

		public ReportGesamratingNode() 
            :base()
		{
			if (GewichteFinanzrating.CurrentInstance.DisableRatingSection)
                SetAttribute("Hidden", true);
		}

		override public Control control()
		{
			base.control();
			this.Form.BackgroundImage = null;
			this.Form.BackColor = Color.White;
			return this.Form;
		}

		public override Paragraph CreateRenderInfo(bool printing)
		{
			RenderInfo ri1 = new LabelRenderInfo(TableStyles.Title);
            ri1.ForcePageBreakBefore = true;
            RenderGesamtrating rinfo = new RenderGesamtrating();
			// Without this subscription, a clicked grade would be stored in the soft facts, but
			// the view would not redraw.
			rinfo.InternalUpdate += OnInternalUpdate;
            return new Paragraph(new RenderInfo[] { ri1, rinfo }, this);
		}

		protected void OnInternalUpdate()
		{
			Form.render();
		}

        public override void SetData(Paragraph ri)
        {
			((LabelRenderInfo)ri[0]).text = "Gesamtrating";
            ((RenderGesamtrating)ri[1]).SetData(r.Content, Document);
        }
	}

}
