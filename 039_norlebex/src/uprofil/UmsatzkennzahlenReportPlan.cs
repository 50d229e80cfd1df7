/*
 * Registers an Umsatzkennzahlen report that selects only Plan years and passes false for both
 * boolean flags.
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
  [ReportAttribute ("UmsatzkennzahlenPlan", "Umsatzkennzahlen-Plan")]
  public class UmsatzkennzahlenReportPlan : KennzahlenReport
  {
     public UmsatzkennzahlenReportPlan()
       : base("Umsatzkennzahlen", false, false, Jahresauswahl.Plan)
     {
     }
  }
}
