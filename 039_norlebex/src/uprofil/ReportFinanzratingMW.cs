/*
 * Builds a financial rating report from simulation results for one alternative, with one rating
 * renderer per simulated period. A document change rebuilds everything. OnTrendChanged clears the
 * paragraph, adds a renderer for each period in the findings, fills each with an MWFinanzrating
 * for that period index, and refreshes.
 */
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Services;
using Evdavik.Sim;

namespace norlebex.uprofil
{
	[Report ("FinanzratingMW", "FinanzratingMW")]
	public class ReportFinanzratingMW : Paragraph, IAlternativeChild
	{
		public int Alternative { get; set; }

		public ReportFinanzratingMW ()
		{
			// Set so the paragraph is rebuilt instead of reused.
			AlwaysRecreate = true;
		}

		protected void CreateStatements ()
		{
			var ergeb = Document.Findings();
			ClearAll ();
			if (ergeb != null) {
				// No findings means no renderers, which leaves the report empty.
				for (int i = 0; i < ergeb.MaxPeriods; i++) {
					this.Add (new RenderFinanzkennzahlenrating {
						Content = ReportSingleFinanzkennzahlenratingNode.ContentDisplay.ABC
										| 	ReportSingleFinanzkennzahlenratingNode.ContentDisplay.Wert
										| 	ReportSingleFinanzkennzahlenratingNode.ContentDisplay.Ampel
					});
				}
			}
		}

		public override void OnDocumentChanged ()
		{
			base.OnDocumentChanged ();
			OnTrendChanged ();
		}

		public void OnTrendChanged ()
		{
			// Statements must exist before SetData, which fills whatever statements the paragraph
			// holds.
			ClearAll ();
			CreateStatements ();
			SetData ();
			base.OnRefresh ();
		}

		public override void SetData (Paragraph ri)
		{
			// The adjustment flag is taken from the first plan statement's parameters and applied
			// to every period.
			var bereinigungIMM = Document.PlanJahresabschluesse()[0].JAManager.param.ItemObject<bool> ("BereinigungIMM");
			var n = new CulturePositionLabel (Document.Currency ());
			RenderInfo[] li = ri.Statements();

			for (int i = 0; i < li.Length; i++) {
				// The loop index serves as the plan year offset, so the renderer at index 2 rates
				// the period two years after the first plan statement.
				var f = new MWFinanzrating (teldarel.data.GewichteFinanzrating.CurrentInstance, bereinigungIMM, this.Document, i, this.Alternative, teldarel.MJPlanung.FinanzratingFunction.rconstants.fkr ());
				((RenderFinanzkennzahlenrating)li [i]).SetData (f, n, Central.Instance.Translator () ["FinanzratingMW"]);
			}
		}
	}
}
