using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The restructuring credits and the credit mirror's derivatives in the second configuration.</summary>
	[Collection("Program2")]
	public class SaniKrediteTests
	{
		readonly ProgramFixture2 F;
		public SaniKrediteTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>"Sanierungskredite" adds a restructuring credit (NORLEBEX.SaniKredite), which "Bündelmanager (Sanierung)" lists;
		/// a credit of the credit mirror takes derivatives ("Neues Instrument").</summary>
		[Fact]
		public void RestructuringCredit_IsBundled_CreditsTakeDerivatives() => F.Run(typeof(SaniKrediteTests), nameof(Sani_));
		static void Sani_()
		{
			P.Rec.Reply = ConsoleResult.No;
			P.Command("FileNew"); // the WPF result nodes are missing under Mono
			P.Select("Sanierungskredite");
			StratNavCommandTests.NewCredit("Tilgungskredit");
			Assert.Single(P.Ui(() => ((norlebex.KreditSpiegel.Kreditinventar)Doc["NORLEBEX.SaniKredite"]).kredite));
			P.Select("Bündelmanager (Sanierung)");
			var rows = P.Ui(() => ProgramHost.All(P.Window).OfType<DataGridView>().Single(g => g.Visible).Rows.Cast<DataGridViewRow>().Select(r => ((string)r.Cells[0].Value).Trim()).ToList());
			Assert.Equal(new[] { "Sanierungskredite", "Tilgung" }, rows);
			P.Select("Kreditspiegel");
			StratNavCommandTests.NewCredit("Tilgungskredit");
			Assert.True(P.Ui(() => ProgramHost.All(ProgramHost.All(P.Window).OfType<norlebex.KreditSpiegel.FormKredit>().Single(k => k.Visible)).OfType<Button>().Single(b => b.Text == "Neues Instrument").Visible));
		}
	}
}
