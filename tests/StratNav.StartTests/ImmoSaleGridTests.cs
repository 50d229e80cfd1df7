using System.Linq;
using System.Windows.Forms;
using Evdavik.Graph;
using Evdavik.Services;
using norlebex.Immo;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The third configuration's property editor ("Immobilien"): the grid of the "Verkauf" pane.</summary>
	[Collection("Program3")]
	public class ImmoSaleGridTests
	{
		readonly ProgramFixture3 F;
		public ImmoSaleGridTests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>
		/// The document's sale, its office row valued at no price, edited on its pane as a user does: "Vertragsmiete" picked as the
		/// rented price and 12 typed as the rent markup; the run values the two offices at twelve times a year's contract rent.
		/// </summary>
		[Fact]
		public void SaleGrid_PickedPriceAndTypedMarkupReachTheRun() => F.Run(typeof(ImmoSaleGridTests), nameof(Sale_));
		static void Sale_()
		{
			TreeWalkTests.DocumentWithData();
			P.Select("Immobilien");
			P.Ui(() =>
			{
				var layer = ((ImmoDoc)Doc["NORLEBEX.IMMO"]).Layers[0];
				var sell = layer.NodeList.Single(n => n.SpeciesName == "Sell");
				sell.ItemObject<Sales>("Sales")["buero"].rentedprice = "Zero";
				layer.Select(sell, SelectMode.replace); // its pane shows the sale
				Application.DoEvents();
				var pane = ProgramHost.All(P.Program.CurrentNode.control()).OfType<SaleControl>().Single(c => c.Visible);
				var grid = ProgramHost.All(pane).OfType<DataGridView>().Single();
				var row = grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells["kindColumn"].Value == "buero");
				Assert.Equal("Null", row.Cells["unrentedprice"].FormattedValue); // a new row's default price is one of the choices
				grid.CurrentCell = row.Cells["rentedprice"];
				grid.BeginEdit(true);
				var combo = (ComboBox)grid.EditingControl;
				combo.SelectedIndex = combo.FindStringExact("Vertragsmiete");
				grid.CurrentCell = row.Cells["aufschlag"]; // leaving the cell stores the pick
				grid.BeginEdit(true);
				grid.EditingControl.Text = "12";
				grid.EndEdit();
			});
			var run = StratNavCommandTests.SimulateCommand(400);
			Assert.Null(run.Error);
			var f = P.Ui(() => Doc.Get(Evdavik.Aggr.SimResult.Findings));
			Assert.Equal(2 * 100 * 10 * 12 * 12, f.Result["Notverkehrswert", 0, 0].mw, 6);
		}
	}
}
