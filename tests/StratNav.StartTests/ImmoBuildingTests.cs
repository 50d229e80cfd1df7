using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Graph;
using Evdavik.Services;
using norlebex.Immo;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The third configuration's property editor ("Immobilien"): the sale's grid, a construction and a building's costs, drawn and filled as a user does.</summary>
	[Collection("Program3")]
	public class ImmoBuildingTests
	{
		readonly ProgramFixture3 F;
		public ImmoBuildingTests(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		static GraphControl Canvas() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<GraphControl>().Single();
		static GraphLayer Layer => ((ImmoDoc)Doc["NORLEBEX.IMMO"]).Layers[0];

		/// <summary>The result among the results of a run (Extras → Einstellungen, "Ergebnisse").</summary>
		static void Request(string name) => P.Ui(() => Evdavik.Central.Instance.Settings().Get(Evdavik.Sim.QuantilManager.DefaultSettingsName).AddDefinition(new Evdavik.Sim.QuantilDefinition(name, true, false, false, false, false, false)));
		static void Unrequest(string name) => P.Ui(() => { var q = Evdavik.Central.Instance.Settings().Get(Evdavik.Sim.QuantilManager.DefaultSettingsName); q.List.Remove(q[name]); });

		/// <summary>A node drawn with the toolbar's tool, as the mouse drags its frame.</summary>
		internal static NodeObj Draw(string tool, int x, int y, int size) => P.Ui(() =>
		{
			var gc = Canvas();
			var t = gc.Manager[tool];
			var info = t.BeginTool(gc, new Point(x, y));
			t.MoveTool(info, new Point(x + size, y + size));
			t.EndTool(ref info, new Point(x + size, y + size));
			Application.DoEvents();
			return (NodeObj)Layer.SelectedObjects.Single();
		});

		/// <summary>"Abfolge" drawn from the first anchor of one node to the first of the other, as the mouse hovers, presses, drags and lets go.</summary>
		static void Link(NodeObj from, NodeObj to) => P.Ui(() =>
		{
			var gc = Canvas();
			var t = gc.Manager["ToolLink"];
			Point At(NodeObj n) => Point.Round(gc.DocToControl(n.AnchorSpot(0)));
			t.HoverTool(gc, At(from));
			var info = t.BeginTool(gc, At(from));
			Assert.NotNull(info);
			t.MoveTool(info, At(to));
			t.EndTool(ref info, At(to));
			Application.DoEvents();
			Assert.Contains(Layer.EdgeList.Cast<EdgeObj>(), e => e.Source == from && e.Target == to);
		});

		/// <summary>
		/// Purchase → construction (100,000 over 6 months, begun in the purchase month as the drawn nodes' dates are) → building →
		/// sale, drawn and linked with the toolbar, no plot: the run books the construction in the building values.
		/// </summary>
		[Fact]
		public void DrawnConstruction_Runs() => F.Run(typeof(ImmoBuildingTests), nameof(Construction_));
		static void Construction_()
		{
			TreeWalkTests.DocumentWithData();
			P.Select("Immobilien");
			P.Ui(() => { P.Window.Size = new Size(1000, 800); Application.DoEvents(); }); // the canvas shows the drawn nodes
			var buy = Draw("ToolBuy", 10, 300, 40);
			var bau = Draw("ToolConstruction", 80, 300, 40);
			var building = Draw("ToolBuilding", 150, 300, 60);
			var sell = Draw("ToolSell", 250, 300, 40);
			Link(buy, bau);
			Link(bau, building);
			Link(building, sell);
			P.Ui(() =>
			{
				var start = Doc.PlanJahresabschluesse()[0].startdate;
				buy.set_ItemObject("Kaufdatum", start); bau.set_ItemObject("Begin", start); // begun in the purchase month, as the drawn nodes' dates
				bau.set_ItemObject("construction", new Evdavik.Distribution.Cabinet { FixedValue = 100000 });
				bau["Dauer"] = 6;
				sell.ItemObject<Sales>("Sales").Verkauf = start.AddYears(-1); // sold before the plan: held
			});
			Request("BilanzwertGebaeude");
			var errors = P.Rec.Errors.Count;
			var run = StratNavCommandTests.SimulateCommand(400);
			Unrequest("BilanzwertGebaeude");
			Assert.Null(run.Error);
			Assert.Empty(P.Rec.Errors.Skip(errors).Select(e => e.ToString()));
			// the document's building (200,000) and the construction finished in the first year
			Assert.Equal(200000 + 100000, run.Ergebnisse.Result["BilanzwertGebaeude", 0, 0].mw, 6);
		}

		/// <summary>
		/// "Gebäude" pane, "Gebäudekosten": "Klasse" offers the cost classes, which the document keeps; a cost of the class
		/// "Instandhaltung", given a month's amount per building in the document's classes (dialog "Gebäudekosten"), reaches the
		/// run's costs: 12 × 1,000. The class is picked by its label and kept by its id.
		/// </summary>
		[Fact]
		public void BuildingCost_ClassOfferedKeptAndRun() => F.Run(typeof(ImmoBuildingTests), nameof(Cost_));
		static void Cost_()
		{
			TreeWalkTests.DocumentWithData();
			Request("BewirtschaftungskostenOut");
			var before = StratNavCommandTests.SimulateCommand(400).Ergebnisse.Result["BewirtschaftungskostenOut", 0, 0].mw;
			P.Select("Immobilien");
			var building = P.Ui(() => Layer.NodeList.Single(n => n.SpeciesName == "Building"));
			var offered = P.Ui(() =>
			{
				var costs = new BuildingCostList { new BuildingCost { price = new Evdavik.Distribution.Cabinet { FixedValue = 1000 } } }; // a cost of 1,000
				building.set_ItemObject("BuildingCosts", costs);
				Layer.Select(building);
				Application.DoEvents();
				var pane = ProgramHost.All(P.Program.CurrentNode.control()).OfType<BuildingCostControl>().Single(c => c.Visible);
				var grid = ProgramHost.All(pane).OfType<DataGridView>().Single();
				grid.CurrentCell = grid.Rows[0].Cells[0]; // "Klasse"
				grid.BeginEdit(true);
				var combo = (ComboBox)grid.EditingControl;
				var items = combo.Items.Cast<object>().Select(o => combo.GetItemText(o)).ToList();
				combo.SelectedIndex = combo.FindStringExact("Instandhaltung");
				grid.CurrentCell = grid.Rows[0].Cells[1]; // leaving the cell stores the pick
				return new { items, costs[0].cid };
			});
			Assert.Contains("Instandhaltung", offered.items);
			Assert.Equal("Inst", offered.cid);
			var unitClasses = P.Ui(() => // the units' costs ("Einheiten") offer the document's unit cost classes
			{
				Layer.Select(Layer.NodeList.Single(n => n.SpeciesName == "Compound"));
				Application.DoEvents();
				var grid = ProgramHost.All(ProgramHost.All(P.Program.CurrentNode.control()).OfType<CostControl>().Single(c => c.Visible)).OfType<DataGridView>().Single();
				return ((CostDefList)((DataGridViewComboBoxColumn)grid.Columns["cid"]).DataSource).Select(d => d.label).ToList();
			});
			Assert.Contains("Umlegbare Betriebskosten", unitClasses);
			var def = P.Ui(() => ((ImmoDoc)Doc["NORLEBEX.IMMO"]).buildingcostdefinitions.Single(d => d.label == "Instandhaltung"));
			def.scale = BuildingReferenceScale.BuildingMonth; def.recurrence = BuildingRecurrence.monthly; // "Gebäudekosten": a month's amount per building
			var after = StratNavCommandTests.SimulateCommand(400).Ergebnisse.Result["BewirtschaftungskostenOut", 0, 0].mw;
			Unrequest("BewirtschaftungskostenOut");
			Assert.Equal(before + 12 * 1000, after, 6);
		}

		/// <summary>"Gebäude" pane, "Gebäudekosten": 1000 typed into a new cost's "Höhe" (the row a click on the grid's last row adds) is stored
		/// as 1,000 (under Mono the digits went before the cell's "0,0000 €", storing 10,000).</summary>
		[Fact]
		public void BuildingCost_PriceTypedIntoANewRowIsStoredAsTyped() => F.Run(typeof(ImmoBuildingTests), nameof(CostTyped_));
		static void CostTyped_()
		{
			TreeWalkTests.DocumentWithData();
			P.Select("Immobilien");
			var costs = new BuildingCostList { new BuildingCost() };
			P.Ui(() =>
			{
				var building = Layer.NodeList.Single(n => n.SpeciesName == "Building");
				building.set_ItemObject("BuildingCosts", costs);
				Layer.Select(building);
				Application.DoEvents();
				var grid = ProgramHost.All(ProgramHost.All(P.Program.CurrentNode.control()).OfType<BuildingCostControl>().Single(c => c.Visible)).OfType<DataGridView>().Single();
				grid.CurrentCell = grid.Rows[0].Cells["price"];
				grid.Focus();
				ProgramHost.TypeKeys("1000", Keys.Tab);
			});
			Assert.Equal(1000, P.Ui(() => costs.Single().price.FixedValue));
		}

		/// <summary>"Gebäude" pane, its edit button: the dialog "Gebäudekosten" offers "Bezug" and "Turnus" as choices of their values, both in view.</summary>
		[Fact]
		public void BuildingCostDialog_OffersReferenceAndRecurrence() => F.Run(typeof(ImmoBuildingTests), nameof(CostDialog_));
		static void CostDialog_()
		{
			TreeWalkTests.DocumentWithData();
			P.Select("Immobilien");
			object[] offered = null;
			P.Answer(f =>
			{
				var grid = ProgramHost.All(f).OfType<DataGridView>().Single();
				offered = new[] { "scale", "recurrence" }.Select(m => grid.Columns.Cast<DataGridViewColumn>().Single(c => c.DataPropertyName == m))
					.Select(c => c is DataGridViewComboBoxColumn combo && grid.GetColumnDisplayRectangle(c.Index, true).Width == c.Width ? combo.DataSource : null).ToArray();
				f.Close();
				return true;
			});
			P.Ui(() =>
			{
				Layer.Select(Layer.NodeList.Single(n => n.SpeciesName == "Building"));
				Application.DoEvents();
				((Button)ProgramHost.All(ProgramHost.All(P.Program.CurrentNode.control()).OfType<BuildingCostControl>().Single(c => c.Visible)).Single(b => b.Name == "btnEdit")).PerformClick();
			});
			Assert.Equal(Enum.GetValues(typeof(BuildingReferenceScale)), offered[0]);
			Assert.Equal(Enum.GetValues(typeof(BuildingRecurrence)), offered[1]);
		}

		/// <summary>
		/// The document's sale, its office row valued at no price, edited on its pane as a user does: "Vertragsmiete" picked as the
		/// rented price and 12 typed as the rent markup; the run values the two offices at twelve times a year's contract rent.
		/// </summary>
		[Fact]
		public void SaleGrid_PickedPriceAndTypedMarkupReachTheRun() => F.Run(typeof(ImmoBuildingTests), nameof(Sale_));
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
