using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>An asset of the fixed-asset schedule (001) entered on its page, config2's "Anlageinventar".</summary>
	[Collection("Program2")]
	public class AnlageFormTests
	{
		readonly ProgramFixture2 F;
		public AnlageFormTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>Cost and book value 1000, depreciation of cost at "10" (beside the "%" label) over two plan years: as typed,
		/// the payment series shows the book value 1000 - 10 % of 1000 = 900, then 800.</summary>
		[Fact]
		public void TypedAsset_ThePaymentSeriesFollows() => F.Run(typeof(AnlageFormTests), nameof(Typed_));
		static void Typed_()
		{
			P.Rec.Reply = ConsoleResult.No;
			P.Command("FileNew"); // reports the WPF nodes Mono lacks (README)
			P.Ui(() => { var plan = NavBase.Program.CurrentDocument.PlanJahresabschluesse(); plan.Add(plan.CreateJahresabschluss()); });
			P.Select("Anlageinventar");
			P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Button>().Single(b => b.Text == "Neue Anlage").PerformClick());
			P.Select("Anlage");
			var bw = P.Ui(() =>
			{
				var page = P.Program.CurrentNode.control();
				Control Box(string name) => ProgramHost.All(page).First(c => c.Name == name);
				Box("AHK").Text = "1000";
				Box("Buchwert").Text = "1000";
				((RadioButton)Box("RadioAfa2")).Checked = true;
				Box("AfaPercent").Text = "10";
				var grid = (DataGrid)Box("DataGrid2");
				return ((System.Data.DataView)grid.DataSource).Table.Rows.Cast<System.Data.DataRow>().Select(r => (double)r["BWEnde"]).ToArray();
			});
			Assert.Equal(new[] { 900.0, 800.0 }, bw);
			// a generic position's page takes "10" as 10 % too
			P.Select("Konzessionen, Schutzrechte");
			P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).First(c => c.Name == "AfaPercent").Text = "10");
			Assert.Equal(0.1, P.Ui(() => ((norlebex.Anlagespiegel.AnlagenodeGeneric)P.Program.CurrentNode).MAnlage.afaPercent), 6);
		}
	}
}
