using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using norlebex.Holding;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The holding pages of the second configuration (StratNav2.dat): subsidiaries are saved documents.</summary>
	[Collection("Program2")]
	public class HoldingCommandTests
	{
		readonly ProgramFixture2 F;
		public HoldingCommandTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static HoldingData Holding => (HoldingData)NavBase.Program.CurrentDocument["VC.Holding"];

		/// <summary>Saves the current document under a new temporary name (FileSaveAs) and returns the name.</summary>
		internal static string SaveAs()
		{
			var file = Path.Combine(Path.GetTempPath(), "tochter-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".riko");
			P.Answer(ProgramHost.FileDialog(file));
			Assert.Empty(P.Command("FileSaveAs"));
			return file;
		}

		// "Hinzufügen" on the page "Tochterunternehmen" takes a saved document as subsidiary; "Risikofaktoren Mix" and
		// "Alternativen für Holding" read its file and show it (its name as the first alternative, the group as the last)
		[Fact]
		public void ADocumentAddedOnTheImportPage_IsTheFirstAlternativeOfTheMixAndBundlePages() => F.Run(typeof(HoldingCommandTests), nameof(Import_));
		static void Import_()
		{
			TreeWalkTests.DocumentWithData();
			var file = SaveAs();
			P.Command("FileNew");
			P.Select("Tochterunternehmen");
			var errors = P.Rec.Errors.Count;
			P.Answer(ProgramHost.FileDialog(file));
			P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Button>().Single(b => b.Text == "Hinzufügen").PerformClick());
			Assert.Equal(new[] { file }, P.Ui(() => Holding.affiliates.Select(a => a.Filename).ToArray()));
			var name = Path.GetFileNameWithoutExtension(file);
			P.Select("Risikofaktoren Mix");
			Assert.Equal(new[] { name, "Konzern" }, P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<VerticalLabel>().Select(l => l.Text).ToArray()));
			P.Select("Alternativen für Holding");
			Assert.Equal(name, P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single().Rows[0].Cells[0].Value));
			Assert.Equal(errors, P.Rec.Errors.Count);
		}
	}
}
