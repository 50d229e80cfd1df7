using System.Windows.Forms;
using Evdavik.Aggr;

namespace norlebex.Risiken
{
	/// <summary>The plan uncertainties of the document's plan parameters (FormPlanungsunsicherheiten), written back when the page is left.</summary>
	[Evdavik.Infrastructure.Attributes.Node("Planungsunsicherheiten", "Planungsunsicherheiten")]
	public class PlanungsunsicherheitenNode : Evdavik.Nodes.FormNode
	{
		protected FormPlanungsunsicherheiten m_form;

		public override Control control()
		{
			if (m_form == null)
				m_form = new FormPlanungsunsicherheiten();
			return m_form;
		}

		public override void ToForm()
		{
			base.ToForm();
			control();
			m_form.SetDocument(new SchwankungenDocument(m_document));
		}

		public override void FromForm()
		{
			base.FromForm();
			m_form?.SaveDocument();
		}
	}
}
