/*
 * Shows the document's selected trend charts in a two-column WinForms control, rebuilding every
 * chart through ToForm whenever the selection changes. Printing and copying read that control, so
 * it must already exist.
 */
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Evdavik;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Documents;
using Evdavik.Aggr.Charts;
using Evdavik.Services;
using teldarel.data;
using Evdavik.Aggr;
using Evdavik.Commands;
using Evdavik.Framework.Infrastructure;

namespace norlebex.TrendCharts
{
	[NodeAttribute("MSTrendChart", "Trend Charts(neu)")]
	public class TrendChartNode : FormNode
	{
		private TrendChartControl m_form;
		private SafeWrap<teldarel.data.TrendCharts> m_tc;

		public TrendChartNode()
		{
		}

		public override Control control()
		{
			// Built once and reused; if no document is set yet, OnSetDocument attaches the
			// settings later.
			if (m_form == null)
			{
				m_form = new TrendChartControl
				{
					Columns = 2
				};
				if (m_document != null)
					m_form.Settings = (IUserSettings)m_document["Evdavik.US"];
			}
			return m_form;
		}

		public override bool Copyable()
		{
			return true;
		}

		public override Paragraph CreateRenderInfo(bool printing)
		{
			if (!printing)
				return null;

			return m_form.Charts1.CreateParagraph();

		}

		#region GetCopyDataObject
		public override System.Windows.Forms.DataObject GetCopyDataObject()
		{
			return m_form.GetCopyDataObject();
		}
		#endregion

		protected override void OnSetDocument()
		{
			base.OnSetDocument();

			// Unhooking the previous wrapper first stops a replaced document's selection from
			// still calling ToForm.
			if (m_tc != null)
				m_tc.Content.SelectionChanged -= OnTrendChartsChanged;
			m_tc = UP.TrendCharts.Wrap(m_document);
			m_tc.Content.SelectionChanged += OnTrendChartsChanged;
			if (m_form != null)
				m_form.Settings = (IUserSettings)m_document["Evdavik.US"];
		}

		protected void OnTrendChartsChanged()
		{
			ToForm();
		}

		public override void ToForm()
		{
			base.ToForm();
			// Creates m_form if needed, since a selection change can arrive before the control was
			// requested.
			control();
			m_form.Clear();

			int cnt = m_tc.Content.Count;
			if (cnt > 0)
			{
				for (int i = 0; i < cnt; i++)
				{
					// Charts are looked up by entry name with alternative 0; a null chart is
					// skipped, so the control can hold fewer charts than entries.
					PlanChartContent cnt1 = new PlanChartContent(m_tc.Content[i].name, 0);
					System.Windows.Forms.DataVisualization.Charting.Chart chart1 = cnt1.CreateMSChart(m_document);
					if (chart1 != null)
						m_form.AddChart(chart1);
				}
			}
		}
	}
}
