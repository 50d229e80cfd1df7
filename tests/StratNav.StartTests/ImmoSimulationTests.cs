using System;
using System.Drawing;
using System.Linq;
using Evdavik.Services;
using Evdavik.Graph;
using norlebex.Immo;
using teldarel.data;
using Xunit;
using ShapeTemplate = norlebex.Immo.ShapeTemplate;

namespace StratNav.Tests
{
	/// <summary>The third configuration's real-estate simulation (frame ImmoFrame), started with the command "Simulate".</summary>
	[Collection("Program3")]
	public class ImmoSimulationTests
	{
		readonly ProgramFixture3 F;
		public ImmoSimulationTests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		static NodeObj Node(ImmoDoc model, string species, float x, float y, float w, float h)
		{
			var n = new NodeObj(ShapeTemplate.OnlyInstance.species[species]) { Location = new PointF(x, y), Size = new SizeF(w, h) };
			model.Layers[0].NodeList.Add(n);
			return n;
		}

		/// <summary>
		/// The current document's property model: bought at <paramref name="start"/>, a 500 m² plot with a building with a compound of two
		/// 100 m² offices let at 10 EUR/m² a month (contracts of ten years), valued at ten times the contract's cold rent.
		/// </summary>
		internal static void Property(DateTime start)
		{
			var model = (ImmoDoc)Doc["NORLEBEX.IMMO"];
			model.SimulationYears = 3;
			var p = new ContractPrototype { typename = "Büro", Nutzungsart = KindOfUse.AllKinds.Single(k => k.kind == "buero") };
			p.Vertragslaufzeit.FixedValue = 120;
			p.leerstand.Add(new Leerstand());
			p.Rent.RentScale = RentScale.QM;
			p.Rent.phases.Add(new RentPrice { Duration = 10, Kaltmiete = new Evdavik.Distribution.Cabinet { FixedValue = 10 } });
			model.prototypes.Add(p);
			var buy = Node(model, "Buy", 0, 0, 50, 50);
			buy.set_ItemObject("Kaufdatum", start);
			buy["ValueBuilding"] = 200000;
			buy["Beleihungssatz"] = 0.6;
			buy["Area"] = 500;
			Node(model, "Plot", 90, -10, 220, 220)["BRW"] = 100;
			var building = Node(model, "Building", 100, 0, 200, 200);
			var compound = Node(model, "Compound", 120, 20, 100, 100);
			compound["NumberOfUnits"] = 2;
			compound.set_ItemObject("AreaPerUnit", new Evdavik.Distribution.Cabinet { FixedValue = 100 });
			compound.set_ItemObject("ContractOpportunities", new OpportunityList { new ContractOpportunity { prototype = "Büro", weight = 1 } });
			var sell = Node(model, "Sell", 400, 0, 50, 50);
			var sales = new Sales { Verkauf = start.AddYears(-1), DirectMultiplier = true };
			foreach (var k in KindOfUse.AllKinds) // one multiplier a kind of use, as the sale editor makes them
				sales.Multipliers.Add(new SaleMultiplier { kind = k.kind, rentedprice = "Contract", aufschlag = new Evdavik.Distribution.Cabinet { FixedValue = 10 } });
			sell.set_ItemObject("Sales", sales);
			var link = ShapeTemplate.OnlyInstance.species["Link"];
			model.Layers[0].EdgeList.Add(new EdgeObj(new AnchorPoint(buy, 0), new AnchorPoint(building, 0), link));
			model.Layers[0].EdgeList.Add(new EdgeObj(new AnchorPoint(building, 0), new AnchorPoint(sell, 0), link));
		}

		/// <summary>
		/// "Simulation starten" on a document with the property (no abort condition: no page sets one), its overdraft line and a
		/// 10-year annuity loan of 150,000 at 5 %: the findings go into the document, with the loan's remaining debt and the
		/// property's emergency value; the report of the property's credits shows the loan ranked on the page of the credit ranks.
		/// </summary>
		[Fact]
		public void Simulate_RunsThePropertyModelWithItsCredits() => F.Run(typeof(ImmoSimulationTests), nameof(Simulate_));
		static void Simulate_()
		{
			TreeWalkTests.DocumentWithData(); // the property bought at the plan's start, an overdraft line
			P.Ui(() => Doc.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(new norlebex.KreditSpiegel.BaseKredit
			{
				id = "D1", bezeichnung = "Darlehen", nominal = 150000, anfang = Doc.PlanJahresabschluesse()[0].startdate, kalender = "30/360",
				Phasen = new norlebex.KreditSpiegel.KreditPhase[] { new norlebex.KreditSpiegel.PhaseAnnuitaet { TotalLength = new norlebex.Divers.DaySpan(10, 0, 0), Zinssatz = new norlebex.Risikofaktor.ZinsDefinition(0.05) } },
			}));
			// the loan ranks first on the page of the credit ranks
			P.Select("Kreditränge");
			P.Ui(() => { var grid = (System.Windows.Forms.DataGridView)P.Program.CurrentNode.control(); grid.Rows[1].Cells["Rang"].Value = 1.0; });
			var run = StratNavCommandTests.SimulateCommand();
			Assert.Null(run.Error);
			var f = P.Ui(() => Doc.Get(Evdavik.Aggr.SimResult.Findings));
			Assert.Same(run.Ergebnisse, f);
			// the annuity: 138,074.31 left after the first year, 125,552.34 after the second
			Assert.Equal(138074.31, f.Result["Kredit_2_Rest", 0, 0].mw, 2);
			Assert.Equal(125552.34, f.Result["Kredit_2_Rest", 1, 0].mw, 2);
			// ten times a year's contract rent of the two offices (2 * 100 m² * 10 EUR * 12) covers it in full
			Assert.Equal(240000, f.Result["Notverkehrswert", 0, 0].mw, 6);
			Assert.Equal(1, f.Result["Kredit_2_RFQ", 0, 0].mw, 6);
			// the report lists the ranked loan with its remaining debt at the end of the first year
			var report = StratNavCommandTests.PageText("Immobilien-Kredite");
			Assert.Contains("Rang 1: Darlehen", report);
			Assert.Contains("138.074,31", report);
		}
	}
}
