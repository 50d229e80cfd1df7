using System.IO;
using System.Linq;
using System.Windows.Forms;
using norlebex.Immo;
using Xunit;
using K = System.Windows.Forms.Keys;

namespace StratNav.Tests
{
	/// <summary>Entries typed as a user does, under Mono as on .NET (first configuration).</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>"Planungsunsicherheiten": "q" typed into a correlation and Return (refused, its editor stays), then another page: the grid keeps its cells.</summary>
		[Fact]
		public void Korrelation_ARefusedLetterThenAnotherPageLeavesTheGrid() => F.Run(typeof(StratNavCommandTests), nameof(RefusedCorrelation_));
		static void RefusedCorrelation_()
		{
			NewDocument();
			P.Select("Planungsunsicherheiten");
			var errors = P.Rec.Errors.Count;
			DataGridView Grid() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<DataGridView>().Single(g => g.Name == "dataGridView1");
			var size = P.Ui(() => { var g = Grid(); g.CurrentCell = g.Rows[0].Cells[1]; g.Focus(); ProgramHost.TypeKeys("q", K.Return); return g.Columns.Count * 100 + g.Rows.Count; });
			P.Select("Planjahre");
			P.Select("Planungsunsicherheiten");
			Assert.Equal(size, P.Ui(() => Grid().Columns.Count * 100 + Grid().Rows.Count));
			Assert.Equal(errors, P.Rec.Errors.Count);
		}

		/// <summary>Kreditspiegel, a new annuity loan's "Nominal": 100000 + Tab, 250000 + Return, then "abc" + Tab (refused): the credit keeps 250000.</summary>
		[Fact]
		public void Kreditspiegel_ARefusedNominalKeepsTheLastTyped() => F.Run(typeof(StratNavCommandTests), nameof(RefusedAfterTyped_));
		static void RefusedAfterTyped_()
		{
			NewDocument();
			P.Select("Kreditspiegel");
			NewCredit("Annuitätenkredit");
			P.Ui(() =>
			{
				var box = ProgramHost.All(ProgramHost.All(P.Window).OfType<norlebex.KreditSpiegel.FormKredit>().Single(f => f.Visible)).OfType<Evdavik.BaseCtrl.DoubleBox>().Single(x => x.Name == "Nominal");
				foreach (var keys in new[] { new object[] { "100000", K.Tab }, new object[] { "250000", K.Return }, new object[] { "abc", K.Tab } }) { box.Focus(); box.SelectAll(); ProgramHost.TypeKeys(keys); }
			});
			Assert.Equal(250000, P.Ui(() => Doc.Get(norlebex.KreditSpiegel.KS.Kredite).kredite.Single().nominal));
		}

		/// <summary>"Relevanzskala": "3x" typed over the base 2000000 is refused and marked; the page selected again shows the base unmarked.</summary>
		[Fact]
		public void Relevanzskala_TheRefusedBasesMarkIsGoneWhenThePageIsSelectedAgain() => F.Run(GetType(), nameof(RelevanzMark_));
		static void RelevanzMark_()
		{
			NewDocumentWithRisks();
			P.Select(@"Risikoanalyse\Relevanzskala");
			string Mark() => P.Ui(() => ((ErrorProvider)typeof(norlebex.Risiken.RelevanzSkala).GetField("m_fehler", Hidden).GetValue(Page())).GetError(Find<TextBox>(Page(), "Basiswert")));
			foreach (var text in new[] { "2000000", "3x" }) P.Ui(() => { var b = Find<TextBox>(Page(), "Basiswert"); b.Focus(); b.SelectAll(); ProgramHost.TypeKeys(text, K.Tab); });
			Assert.NotEqual("", Mark());
			P.Select("Risikoinventar");
			P.Select(@"Risikoanalyse\Relevanzskala");
			Assert.Equal("", Mark());
		}
	}

	/// <summary>The building's "Gebäudekosten" typed as a user does (third configuration).</summary>
	[Collection("Program3")]
	public class BuildingCostEntryTests
	{
		readonly ProgramFixture3 F;
		public BuildingCostEntryTests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;
		static Evdavik.Graph.NodeObj Building => ((ImmoDoc)Doc["NORLEBEX.IMMO"]).Layers[0].NodeList.Single(n => n.SpeciesName == "Building");

		/// <summary>The building selected on "Immobilien"; its costs' grid, its new row's "Höhe" clicked.</summary>
		static DataGridView CostGrid()
		{
			TreeWalkTests.DocumentWithData();
			P.Select("Immobilien");
			return P.Ui(() =>
			{
				((ImmoDoc)Doc["NORLEBEX.IMMO"]).Layers[0].Select(Building);
				Application.DoEvents();
				var grid = ProgramHost.All(ProgramHost.All(P.Program.CurrentNode.control()).OfType<BuildingCostControl>().Single(c => c.Visible)).OfType<DataGridView>().Single();
				grid.Focus();
				grid.CurrentCell = grid.Rows[grid.NewRowIndex].Cells["price"];
				return grid;
			});
		}

		/// <summary>1000 typed and the document saved at once (the entry still in its box): the building holds the cost.</summary>
		[Fact]
		public void BuildingCost_TypedAndSavedAtOnceIsKept() => F.Run(typeof(BuildingCostEntryTests), nameof(Saved_));
		static void Saved_()
		{
			CostGrid();
			P.Ui(() => ProgramHost.TypeKeys("1000"));
			P.Ui(() => NavBase.Program.CurrentDocumentInformation.CurrentFileInfo = new FileInfo(Path.Combine(Path.GetTempPath(), "gebaeudekosten-" + System.Guid.NewGuid().ToString("N") + ".riko")));
			Assert.Empty(P.Command("FileSave"));
			Assert.Equal(new[] { 1000.0 }, P.Ui(() => Building.ItemObject<BuildingCostList>("BuildingCosts")?.Select(c => c.price.FixedValue).ToArray()));
		}

		/// <summary>1000 + Return typed into the empty grid adds one row; a click into the new row below it throws nothing.</summary>
		[Fact]
		public void BuildingCost_TypedIntoTheEmptyGridAddsOneRow() => F.Run(typeof(BuildingCostEntryTests), nameof(NewRow_));
		static void NewRow_()
		{
			var grid = CostGrid();
			var errors = P.Rec.Errors.Count;
			P.Ui(() => ProgramHost.TypeKeys("1000", K.Return));
			Assert.Equal(2, P.Ui(() => grid.Rows.Count)); // the cost and the new row
			P.Ui(() => { grid.CurrentCell = grid.Rows[grid.NewRowIndex].Cells["tomonth"]; grid.CurrentCell = grid.Rows[0].Cells["from"]; });
			Assert.Equal(errors, P.Rec.Errors.Count);
			Assert.Equal(new[] { 1000.0 }, P.Ui(() => ((BuildingCostList)((BuildingCostControl)grid.Parent).Costs).Select(c => c.price.FixedValue).ToArray()));
		}
	}
}
