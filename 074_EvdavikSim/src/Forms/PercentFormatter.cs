using System.Windows.Forms;

namespace Evdavik.Sim.Forms
{
	/// <summary>Shows a grid column as percent (088 KostenControl's probability column, 043 SaleControl's rlz column).</summary>
	public class PercentFormatter
	{
		public PercentFormatter(DataGridView dgv, DataGridViewColumn column)
		{
			column.DefaultCellStyle.Format = "0.##%";
		}
	}
}
