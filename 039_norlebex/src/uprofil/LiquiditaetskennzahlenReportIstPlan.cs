/*
 * Registers a Liquiditaetskennzahlen report whose year selection ORs the Ist and Plan flags
 * together, with both boolean flags false like the Plan-only variant.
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
  [ReportAttribute ("LiquiditaetskennzahlenIstPlan", "Liquiditaetskennzahlen-Ist+Plan")]
  public class LiquiditaetskennzahlenReportIstPlan : KennzahlenReport
  {
    public LiquiditaetskennzahlenReportIstPlan ()
      : base ("Liquiditaetskennzahlen", false, false, Jahresauswahl.Ist | Jahresauswahl.Plan)
    {
    }
  }
}
