/*
 * Registers a Compare report over the Liquiditaetskennzahlen group; unlike the Plan and Ist+Plan
 * variants, it passes true as the first flag, together with Jahresauswahl.Compare.
 */
using Evdavik.Infrastructure.Attributes;
using Evdavik.BaseCtrl;
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Services;
using Evdavik.Render;
using Evdavik.Aggr;
using static Evdavik.Transferer;
using System.Windows.Forms;
using Evdavik.Elements.Table;
using teldarel.data;

namespace norlebex.uprofil
{
	[ReportAttribute ("LiquiditaetskennzahlenCompare", "Liquiditaetskennzahlen-Compare")]
		public class LiquiditaetskennzahlenReportCompare : KennzahlenReport
	{
    public LiquiditaetskennzahlenReportCompare ()
			: base ("Liquiditaetskennzahlen", true, false, Jahresauswahl.Compare)
		{
		}
	}
}
