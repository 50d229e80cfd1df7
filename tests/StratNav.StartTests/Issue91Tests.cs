using System.IO;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Issue 91: a loss typed into a risk's "Bewertung" grid as a user does (first configuration).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>"Schaden" clicked, 50000 typed and the document saved at once (the cell still in edit): the saved file has the loss.</summary>
		[Fact]
		public void RiskAssessment_ALossTypedAndSavedAtOnceIsSaved() => F.Run(typeof(StratNavCommandTests), nameof(LossSaved_));
		static void LossSaved_()
		{
			NewDocumentWithRisks();
			RiskPage(1);
			var grid = norlebex.Risiken.RisikoBewertungNode.Form.Grid;
			var file = Path.Combine(NewDir(), "r.riko");
			P.Ui(() => { grid.Focus(); grid.CurrentCell = grid[2, 0]; ProgramHost.TypeKeys("50000"); Current.CurrentFileInfo = new FileInfo(file); });
			Assert.True(P.Ui(() => grid.IsCurrentCellInEditMode));
			Assert.Empty(P.Command("FileSave"));
			Assert.Contains("<Damage>50000</Damage>", File.ReadAllText(file));
		}
	}
}
