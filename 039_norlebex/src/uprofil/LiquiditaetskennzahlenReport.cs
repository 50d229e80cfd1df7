/*
 * Registers two KennzahlenReport variants: an Ist report over the Liquiditaetskennzahlen group
 * built with the base's one-argument constructor, and a Plan-only report over the
 * Sonstigekennzahlen group.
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
  [ReportAttribute ("Liquiditaetskennzahlen", "Liquiditätskennzahlen-Ist")]
  public class LiquiditaetskennzahlenReport : KennzahlenReport
  {
    public LiquiditaetskennzahlenReport ()
      : base ("Liquiditaetskennzahlen")
    {
    }
  }

	[ReportAttribute ("SonstigekennzahlenPlan", "Sonstigekennzahlen-Plan")]
	public class SonstigekennzahlenReportPlan : KennzahlenReport
	{
		/// <summary>
		/// Differs from the Sonstigekennzahlen Compare report only in the first flag and the year
		/// selection.
		/// </summary>
		public SonstigekennzahlenReportPlan ()
			: base ("Sonstigekennzahlen", false, false, Jahresauswahl.Plan)
		{
		}
  }
}
