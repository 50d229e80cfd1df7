using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>FNav's Bündelmanager (026) in the third shipped configuration, with the credit mirror and the fixed-asset schedule.</summary>
	[Collection("Program3")]
	public class FNavBuendelTests
	{
		readonly ProgramFixture3 F;
		public FNavBuendelTests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>The page lists an optional credit of "Optionale Kredite" and a leasing contract of the fixed-asset schedule, each under its group.</summary>
		[Fact]
		public void Buendelmanager_ListsOptionalCreditsAndLeasing() => F.Run(typeof(FNavBuendelTests), nameof(Buendelmanager_));
		static void Buendelmanager_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() =>
			{
				((norlebex.KreditSpiegel.Kreditinventar)Doc["RatNav.Kreditspiegel"]).AddKredit(norlebex.KreditSpiegel.KSSetup.CreateTilgung());
				Doc.Get(norlebex.Anlagespiegel.AnlageDoc.Leasinginventar).leasing.Add(new norlebex.Anlagespiegel.NormalLeasing { bezeichnung = "Stapler" });
			});
			var errors = P.Rec.Errors.Count;
			P.Select("Bündelmanager (Finanzierung)");
			var rows = P.Ui(() => ProgramHost.All(P.Window).OfType<DataGridView>().Single(g => g.Visible).Rows.Cast<DataGridViewRow>().Select(r => ((string)r.Cells[0].Value).Trim()).ToList());
			Assert.Empty(P.Rec.Errors.Skip(errors));
			Assert.Equal(new[] { "Optionale Kredite", "Tilgung", "Leasing", "Leasing Stapler" }, rows);
		}
	}
}
