using System.IO;
using System.Linq;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Issue 95: a scenario typed into the new row of a risk's "Bewertung" grid as a user does (first configuration).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>A scenario's text typed into the new row's first cell only, then saved at once (the text still in the cell's edit): the saved file has it.</summary>
		[Fact]
		public void RiskAssessment_TextTypedIntoTheNewRowAndSavedAtOnceIsSaved() => F.Run(typeof(StratNavCommandTests), nameof(NewRowSaved_));
		static void NewRowSaved_()
		{
			NewDocumentWithRisks();
			RiskPage(1);
			var grid = norlebex.Risiken.RisikoBewertungNode.Form.Grid;
			var file = Path.Combine(NewDir(), "r.riko");
			P.Ui(() => { grid.Focus(); grid.CurrentCell = grid[0, grid.NewRowIndex]; ProgramHost.TypeKeys("Brand"); Current.CurrentFileInfo = new FileInfo(file); });
			Assert.Empty(P.Command("FileSave"));
			Assert.Contains("<beschreibung>Brand</beschreibung>", File.ReadAllText(file));
		}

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
