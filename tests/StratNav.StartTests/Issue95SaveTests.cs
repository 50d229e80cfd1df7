using System.IO;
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
	}
}
