using System.IO;
using System.Linq;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Losses and scenarios typed into the new row of a risk's "Bewertung" grid as a user does (first configuration).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>A scenario typed cell by cell into the new row, then another cell clicked; another one typed and saved at once, its loss
		/// still in the cell's edit (the save ends it): each is added once with its values, no error, the saved file has the loss.</summary>
		[Fact]
		public void RiskAssessment_ScenariosTypedIntoTheNewRowAreAddedOnce() => F.Run(typeof(StratNavCommandTests), nameof(NewScenario_));
		static void NewScenario_()
		{
			NewDocumentWithRisks();
			var risk = RiskPage(1);
			var grid = norlebex.Risiken.RisikoBewertungNode.Form.Grid;
			var file = Path.Combine(NewDir(), "r.riko");
			int n = P.Ui(() => risk.schaeden.Count), errors = P.Rec.Errors.Count;
			void Type(string text, double p, string loss)
			{
				int row = grid.NewRowIndex;
				foreach (var (col, keys) in new[] { (0, text), (1, p.ToString()), (2, loss) }) { grid.Focus(); grid.CurrentCell = grid[col, row]; ProgramHost.TypeKeys(keys); }
			}
			P.Ui(() => { Type("Brand", 0.1, "70000"); grid.CurrentCell = grid[0, 0]; Type("Sturm", 0.25, "30000"); Current.CurrentFileInfo = new FileInfo(file); });
			Assert.True(P.Ui(() => grid.IsCurrentCellInEditMode));
			Assert.Empty(P.Command("FileSave"));
			Assert.Equal(errors, P.Rec.Errors.Count);
			Assert.Equal(new[] { ("Brand", 0.1, 70000.0), ("Sturm", 0.25, 30000.0) }, P.Ui(() => risk.schaeden.Skip(n).Select(s => (s.beschreibung, s.haeufigkeit, s.Damage.FixedValue)).ToArray()));
			Assert.Contains("<Damage>30000</Damage>", File.ReadAllText(file));
		}

		/// <summary>Two cells of the untouched new row clicked, then another row: no error, no scenario added.</summary>
		[Fact]
		public void RiskAssessment_CellsOfTheUntouchedNewRowClickedAddNothing() => F.Run(typeof(StratNavCommandTests), nameof(UntouchedNewRow_));
		static void UntouchedNewRow_()
		{
			NewDocumentWithRisks();
			var risk = RiskPage(1);
			var grid = norlebex.Risiken.RisikoBewertungNode.Form.Grid;
			int n = P.Ui(() => risk.schaeden.Count), errors = P.Rec.Errors.Count;
			P.Ui(() => { grid.Focus(); int row = grid.NewRowIndex; grid.CurrentCell = grid[1, row]; grid.CurrentCell = grid[0, row]; grid.CurrentCell = grid[0, 0]; });
			Assert.Equal(errors, P.Rec.Errors.Count);
			Assert.Equal(n, P.Ui(() => risk.schaeden.Count));
		}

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
