using System.Linq;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Issue 95: a loss typed into the new row of a risk's "Bewertung" grid before its scenario (first configuration).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>60000 typed first into the new row's "Schaden" cell, then "Brand" into the row's "Szenario" cell: the scenario has that loss.</summary>
		[Fact]
		public void RiskAssessment_LossTypedFirstIntoTheNewRowIsKept() => F.Run(typeof(StratNavCommandTests), nameof(LossFirst_));
		static void LossFirst_()
		{
			NewDocumentWithRisks();
			var risk = RiskPage(1);
			var grid = norlebex.Risiken.RisikoBewertungNode.Form.Grid;
			int n = P.Ui(() => risk.schaeden.Count);
			P.Ui(() =>
			{
				int row = grid.NewRowIndex;
				foreach (var (col, keys) in new[] { (2, "60000"), (0, "Brand") }) { grid.Focus(); grid.CurrentCell = grid[col, row]; ProgramHost.TypeKeys(keys); }
				grid.CurrentCell = grid[0, 0];
			});
			Assert.Equal(new[] { ("Brand", 60000.0) }, P.Ui(() => risk.schaeden.Skip(n).Select(s => (s.beschreibung, s.Damage.FixedValue)).ToArray()));
		}
	}
}
