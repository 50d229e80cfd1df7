/*
 * Registers a Sonstigekennzahlen report whose year selection ORs the Ist and Plan flags together,
 * with both boolean flags false like the Plan-only variant.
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
  [ReportAttribute ("SonstigekennzahlenIstPlan", "Sonstigekennzahlen-Ist+Plan")]
  public class SonstigekennzahlenReportIstPlan : KennzahlenReport
  {
    public SonstigekennzahlenReportIstPlan ()
      : base ("Sonstigekennzahlen", false, false, Jahresauswahl.Ist | Jahresauswahl.Plan)
    {
    }
  }
}
