/*
 * Tree node that shows the bundle-manager grid for the finance navigator. The form is static, so
 * the first control() call creates it and every instance shares it. ToForm fills it with lines
 * computed from the current document.
 */
using System.Windows.Forms;
using Evdavik.Aggr;
using Evdavik.AppComposition;
// using Evdavik.BaseModules;
// using Evdavik.Data;
// using Evdavik.Docs;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
// using Evdavik.Presentation;
using Evdavik.Properties;
// using norlebex.DropZone;
using teldarel.data;
using teldarel.MJPlanung;

namespace norlebex.FinanzNav
{
	[NodeAttribute("FNBuendelmanager", "BuendelManager (Finanznavigator)")]
	public class BuendelManagerNode : FormNode
	{
		public BuendelManagerNode() : base()
		{
		}
		protected readonly RatNavBuendelManager m_bm = new RatNavBuendelManager();
		protected static FormBuendel m_form;
		public override Control control()
		{
			// The grid shows six alternatives starting at 0, with column 0 disabled for editing.
			return m_form ?? ( m_form = new FormBuendel() { NumAlternatives = 6, FirstAlternative = 0, DisabledColumns = new int[] { 0 } } );
		}


		public override void ToForm()
		{
			base.ToForm();
			// control() must have run before this, since m_form is only created there.
			m_form.SetData(m_bm.Lines(m_document));

		}
	}

}
