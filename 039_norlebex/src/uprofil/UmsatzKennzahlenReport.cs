/*
 * Registers the Ist report over the Umsatzkennzahlen group, using the base's one-argument
 * constructor.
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
  [ReportAttribute ("Umsatzkennzahlen", "Umsatzkennzahlen-Ist")]
  public class UmsatzKennzahlenReport : KennzahlenReport
  {
     public UmsatzKennzahlenReport()
       : base("Umsatzkennzahlen")
     {
     }
  }
}
