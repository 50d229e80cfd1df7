using System.Linq;
using System.Windows.Forms;
using Evdavik.TimeSeries;
using Xunit;
using K = System.Windows.Forms.Keys;

namespace StratNav.Tests
{
	/// <summary>A risk factor's yearly parameter typed as a user does, under Mono as on .NET (first configuration).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>"Risikofaktoren-Definition", the interest rate's Y in year -1: 0,25 and Return, then "abc" and Return (refused, its editor
		/// stays), then another factor: no error, the interest rate keeps 0,25.</summary>
		[Fact]
		public void RFDefinition_AYearlyParameterThenAnotherFactor() => F.Run(typeof(StratNavCommandTests), nameof(RFYearly_));
		static void RFYearly_()
		{
			NewDocument();
			P.Select("Risikofaktoren-Definition");
			var errors = P.Rec.Errors.Count;
			P.Ui(() =>
			{
				P.Window.Size = new System.Drawing.Size(1000, 800); // the parameters' rows shown
				Application.DoEvents();
				var grids = ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().ToList();
				grids[0].CurrentCell = grids[0].Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Zins").Cells[0];
				var g = grids.Single(x => x.Columns.Contains("Y-1"));
				foreach (var text in new[] { "0,25", "abc" }) { g.Focus(); g.CurrentCell = g[0, 0]; ProgramHost.TypeKeys(text, K.Return); }
				grids[0].CurrentCell = grids[0].Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "EUR12M").Cells[0];
			});
			Assert.Equal(errors, P.Rec.Errors.Count);
			Assert.Equal(0.25, P.Ui(() => Doc.Get(norlebex.Risikofaktor.RF.RFI).CurrentSzenario["Zins"].Parameter["Y", -1, ParamType.Double]));
		}
	}
}
