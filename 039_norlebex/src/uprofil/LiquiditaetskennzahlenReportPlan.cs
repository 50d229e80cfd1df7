/*
 * Registers a Liquiditaetskennzahlen report that selects only Plan years and passes false for both
 * boolean flags, matching the Ist+Plan variant otherwise.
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
  [ReportAttribute ("LiquiditaetskennzahlenPlan", "Liquiditaetskennzahlen-Plan")]
  public class LiquiditaetskennzahlenReportPlan : KennzahlenReport
  {
    public LiquiditaetskennzahlenReportPlan ()
      : base ("Liquiditaetskennzahlen", false, false, Jahresauswahl.Plan)
    {
    }
}
}
