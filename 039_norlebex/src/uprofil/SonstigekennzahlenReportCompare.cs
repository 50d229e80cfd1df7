/*
 * Registers a Compare report over the Sonstigekennzahlen group, passing true as the first flag,
 * unlike the Plan and Ist+Plan variants of this group.
 */
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using Evdavik.BaseCtrl;
using Evdavik.Render;
using System.Windows.Forms;
using Evdavik.Services;
using Evdavik.Aggr;
using static Evdavik.Transferer;
using Evdavik.Elements.Table;
using teldarel.data;

namespace norlebex.uprofil
{
	[ReportAttribute ("SonstigekennzahlenCompare", "Sonstigekennzahlen-Compare")]
		public class SonstigekennzahlenReportCompare : KennzahlenReport
	{
    public SonstigekennzahlenReportCompare ()
			: base ("Sonstigekennzahlen", true, false, Jahresauswahl.Compare)
		{
		}
	}
}
