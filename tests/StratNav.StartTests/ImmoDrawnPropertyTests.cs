using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Graph;
using Evdavik.Services;
using norlebex.Immo;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The third configuration's property editor ("Immobilien"): a second property drawn with the editor's toolbar.</summary>
	[Collection("Program3")]
	public class ImmoDrawnPropertyTests
	{
		readonly ProgramFixture3 F;
		public ImmoDrawnPropertyTests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>
		/// Beside the document's property (valued at 240,000), purchase, plot (400 m² at 100 €), building and sale drawn with the
		/// toolbar, the sale dated on its pane: the run adds the plot's 40,000 to the values; the sale's rows stay after save and open.
		/// </summary>
		[Fact]
		public void DrawnProperty_RunsAndAddsItsValue() => F.Run(typeof(ImmoDrawnPropertyTests), nameof(Drawn_));
		static void Drawn_()
		{
			TreeWalkTests.DocumentWithData();
			P.Select("Immobilien");
			var start = P.Ui(() => Doc.PlanJahresabschluesse()[0].startdate);
			var layer = P.Ui(() => ((ImmoDoc)Doc["NORLEBEX.IMMO"]).Layers[0]);
			var buy = ImmoBuildingTests.Draw("ToolBuy", 10, 300, 40);
			var plot = ImmoBuildingTests.Draw("ToolPlot", 80, 290, 120);
			var building = ImmoBuildingTests.Draw("ToolBuilding", 90, 300, 100);
			var sell = ImmoBuildingTests.Draw("ToolSell", 250, 300, 40); // its pane shows the sale
			P.Ui(() =>
			{
				var pane = ProgramHost.All(P.Program.CurrentNode.control()).OfType<SaleControl>().Single(c => c.Visible);
				ProgramHost.All(pane).OfType<DateTimePicker>().Single().Value = start.AddYears(-1); // sold before the plan: held
				pane.ValidateChildren(); // as the focus leaves the date
				buy.set_ItemObject("Kaufdatum", start);
				buy["ValueBuilding"] = 500000; buy["Afa"] = 0.03; buy["Area"] = 400; buy["Beleihungssatz"] = 0.6;
				plot["BRW"] = 100;
				var link = norlebex.Immo.ShapeTemplate.OnlyInstance.species["Link"];
				layer.EdgeList.Add(new EdgeObj(new AnchorPoint(buy, 0), new AnchorPoint(building, 0), link));
				layer.EdgeList.Add(new EdgeObj(new AnchorPoint(building, 0), new AnchorPoint(sell, 0), link));
			});
			var errors = P.Rec.Errors.Count;
			var run = StratNavCommandTests.SimulateCommand();
			Assert.Null(run.Error);
			Assert.Empty(P.Rec.Errors.Skip(errors).Select(e => e.ToString()));
			var f = P.Ui(() => Doc.Get(Evdavik.Aggr.SimResult.Findings));
			Assert.Equal(240000 + 40000, f.Result["Notverkehrswert", 0, 0].mw, 6);
			// save and open: the drawn sale keeps its date and its row per kind of use
			var file = Path.Combine(Path.GetTempPath(), "drawn-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".riko");
			P.Ui(() => NavBase.Program.CurrentDocumentInformation.CurrentFileInfo = new FileInfo(file));
			Assert.Empty(P.Command("FileSave"));
			P.Command("FileNew");
			P.Answer(ProgramHost.FileDialog(file));
			P.Command("FileOpen");
			var sales = P.Ui(() => ((ImmoDoc)Doc["NORLEBEX.IMMO"]).Layers[0].NodeList.Where(n => n.SpeciesName == "Sell").Select(n => n.ItemObject<Sales>("Sales")).Last());
			Assert.Equal(start.AddYears(-1).Date, sales.Verkauf.Date);
			Assert.Equal(P.Ui(() => KindOfUse.AllKinds.Count()), sales.Multipliers.Count);
		}
	}
}
