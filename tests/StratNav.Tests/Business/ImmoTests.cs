using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Framework.Katalog;
using Evdavik.GlobalRes;
using Evdavik.Graph;
using ShapeTemplate = norlebex.Immo.ShapeTemplate;
using Evdavik.Intern;
using Evdavik.Services;
using norlebex.Immo;
using Xunit;

namespace StratNav.Tests
{
	class ImmoTestSettings : System.Configuration.ApplicationSettingsBase { }

	/// <summary>043 norlebex.Immo: the property model editor and the real-estate simulation.</summary>
	public class ImmoTests
	{
		class Katalog : IKatalog
		{
			public ImmoConfig Config = new ImmoConfig { KindOfUse = new[] { new KindOfUse { kind = "office", label = "Büro" } } };
			public norlebex.Risikofaktor.RFConfiguration RF = new norlebex.Risikofaktor.RFConfiguration { definitions = new norlebex.Risikofaktor.RFList() };
			public T Get<T>(string name) where T : class =>
				string.Equals(name, "VC.IMMO", StringComparison.OrdinalIgnoreCase) ? Config as T : name == "NORLEBEX.RF" ? RF as T : null;
			public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
			public bool ContainsElement(string key) => Get<object>(key) != null;
			public void AddRange(IEnumerable<IKatalogElement> elements) { }
			public void Add(IKatalogElement element) { }
			public void Clear() { }
			public IKatalogElement this[IDType<Cat> key] => null;
			public IEnumerable<IKatalogElement> Elements => new IKatalogElement[0];
		}

		static IDocument Document()
		{
			System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
			var central = Central.Instance;
			if (central.Settings() == null)
			{
				central.SetInformation(new StandaloneServiceInformation<ISettingsRegister>(My.SettingsRegister, () => new My()));
				central.Get<ISettingsRegister>(My.SettingsRegister).SetSettings(central, new ImmoTestSettings(), "LocalFileSettingsProvider");
			}
			central.Set(Sole.Catalog, (IReadOnlyCatalog)new Katalog());
			if (central.Get<IResourceCulture>(Sole.Resources) == null)
				central.Set(Sole.Resources, (IResourceCulture)new Evdavik.GlobalRes.Resources());
			var reg = (Evdavik.Distribution.Distributions)central.Get(Evdavik.Distribution.Sole.Distributions);
			if (reg.GetSafe("fix") == null) reg.Register(new Evdavik.Distribution.Fix());
			var t = new DocTemplate();
			t.RegisterExtension(new ImmoExtension());
			return new XMLBasedDocument(t);
		}

		static T Find<T>(Control c) where T : Control => c as T ?? c.Controls.Cast<Control>().Select(Find<T>).FirstOrDefault(x => x != null);

		static NodeObj Node(ImmoDoc model, string species, float x, float y, float w, float h)
		{
			var n = new NodeObj(ShapeTemplate.OnlyInstance.species[species]) { Location = new PointF(x, y), Size = new SizeF(w, h) };
			model.Layers[0].NodeList.Add(n);
			return n;
		}

		/// <summary>
		/// A small property: bought at the start, a 500 m² plot (land value 100 EUR/m²) with one building with a compound of two 100 m² offices let at 10 EUR/m²
		/// a month, valued at ten times the contract cold rent.
		/// </summary>
		static ImmoDoc Model(IDocument doc, DateTime start, DateTime? verkauf = null)
		{
			var model = (ImmoDoc)doc["NORLEBEX.IMMO"];
			model.SimulationYears = 3;
			var office = KindOfUse.AllKinds.Single();
			var p = new ContractPrototype { typename = "Büro", Nutzungsart = office };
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
			var sales = new Sales { Verkauf = verkauf ?? start.AddYears(-1), DirectMultiplier = true };
			sales.Multipliers.Add(new SaleMultiplier { kind = "office", rentedprice = "Contract", aufschlag = new Evdavik.Distribution.Cabinet { FixedValue = 10 } });
			sell.set_ItemObject("Sales", sales);
			var link = ShapeTemplate.OnlyInstance.species["Link"];
			model.Layers[0].EdgeList.Add(new EdgeObj(new AnchorPoint(buy, 0), new AnchorPoint(building, 0), link));
			model.Layers[0].EdgeList.Add(new EdgeObj(new AnchorPoint(building, 0), new AnchorPoint(sell, 0), link));
			return model;
		}

		[Fact]
		public void SimulatorLetsTheUnitsAndValuesTheBuildingFromTheContractRent()
		{
			var start = new DateTime(2026, 1, 1);
			var sim = new norlebex.Immo.Simulation.Simulator(Model(Document(), start), null, start);
			sim.Initialize();
			Assert.Equal(2, sim.Units.Count());
			sim.Step();
			// 2 units * 100 m2 * 10 EUR * 12 months, times the multiplier 10
			Assert.Equal(240000, sim.Price.Verkehrswert, 6);
			Assert.Equal(0.6 * 240000, sim.Price.Beleihungswert, 6);
		}

		[Fact]
		public void BuildingSoldWithinTheYearsBringsTheSaleProceedsInsteadOfAMarketValue()
		{
			var start = new DateTime(2026, 1, 1);
			var sim = new norlebex.Immo.Simulation.Simulator(Model(Document(), start, start.AddMonths(18)), null, start);
			sim.Step();
			Assert.Equal(240000, sim.Price.Verkehrswert, 6);
			Assert.Equal(0, sim.Price.Verkaufserloes, 6);
			// sold in month 18: the rent of the twelve months before values the sale, no market value is left
			sim.Step();
			Assert.Equal(240000, sim.Price.Verkaufserloes, 6);
			Assert.Equal(0, sim.Price.Verkehrswert, 6);
		}

		[Theory]
		[InlineData(6)]
		[InlineData(12)]
		public void BuildingSoldInTheFirstYearBringsTheYearlyValueOnce(int month)
		{
			var start = new DateTime(2026, 1, 1);
			var sim = new norlebex.Immo.Simulation.Simulator(Model(Document(), start, start.AddMonths(month)), null, start);
			sim.Step();
			// the rent of the months before the sale, taken for a whole year
			Assert.Equal(240000, sim.Price.Verkaufserloes, 6);
			sim.Step();
			Assert.Equal(0, sim.Price.Verkaufserloes, 6);
		}

		[Fact]
		public void AQuarterlyCostPerSquareMetreAndMonthIsPaidForThreeMonths()
		{
			var start = new DateTime(2026, 1, 1);
			var model = Model(Document(), start);
			model.costdefinitions.Add(new CostDef { cid = "Verwaltung", scale = ReferenceScale.QMMonth, recurrence = Recurrence.quarterly });
			model.prototypes[0].Costs.Add(new Cost { cid = "Verwaltung", price = new Evdavik.Distribution.Cabinet { FixedValue = 1 } });
			var sim = new norlebex.Immo.Simulation.Simulator(model, null, start);
			sim.Step();
			// 1 EUR/m² a month on 100 m²: 1,200 a year for each unit
			Assert.All(sim.Units, u => Assert.Equal(1200, Enumerable.Range(0, 12).Sum(m => u.months[m].expenses.Sum()), 6));
		}

		[Fact]
		public void AYearlyForwardedCostOfAContractBegunMidYearIsChargedOnForTwelveMonths()
		{
			var start = new DateTime(2026, 1, 1);
			var model = Model(Document(), start);
			// six months empty, then the contract; 1,200 a year of operating costs, passed on in full
			model.prototypes[0].leerstand[0].LeerstandsDauer.FixedValue = 6;
			model.costdefinitions.Add(new CostDef { cid = "UBK", scale = ReferenceScale.UnitYear, recurrence = Recurrence.yearly, Forwardable = 1 });
			model.prototypes[0].Costs.Add(new Cost { cid = "UBK", price = new Evdavik.Distribution.Cabinet { FixedValue = 1200 } });
			var sim = new norlebex.Immo.Simulation.Simulator(model, null, start);
			sim.Step();
			sim.Step();
			// 100 a month from month 6 on: the second year's months 12 to 17 carry the share of the payment in month 6
			Assert.All(sim.Units, u => Assert.Equal(1200, Enumerable.Range(12, 12).Sum(m => u.months[m].IncomeReal), 6));
		}

		[Fact]
		public void ABankruptTenantPaysNoColdRentPastTheYearlyRentAdaption()
		{
			var start = new DateTime(2026, 1, 1);
			var model = Model(Document(), start);
			// the tenant defaults after the first month for 30 months (nothing collected); the rent is adapted yearly
			model.prototypes[0].PoD = 1;
			model.prototypes[0].Ausfalldauer.FixedValue = 30;
			model.prototypes[0].Rent.phases[0].Adaption = RentAdaption.Year;
			var sim = new norlebex.Immo.Simulation.Simulator(model, null, start);
			for (int year = 0; year < 3; year++)
				sim.Step();
			Assert.All(sim.Units, u => Assert.Equal(0, Enumerable.Range(1, 30).Sum(m => u.months[m].IncomeCold), 6));
		}

		[Fact]
		public void TwoColdRentCostsOfOneClassAddUp()
		{
			var start = new DateTime(2026, 1, 1);
			var model = Model(Document(), start);
			// 3 % and 2 % of the cold rent a month, both of the class "Verwaltung"
			model.costdefinitions.Add(new CostDef { cid = "Verwaltung", scale = ReferenceScale.BaseRent, recurrence = Recurrence.monthly });
			model.prototypes[0].Costs.Add(new Cost { cid = "Verwaltung", price = new Evdavik.Distribution.Cabinet { FixedValue = 0.03 } });
			model.prototypes[0].Costs.Add(new Cost { cid = "Verwaltung", price = new Evdavik.Distribution.Cabinet { FixedValue = 0.02 } });
			var sim = new norlebex.Immo.Simulation.Simulator(model, null, start);
			sim.Step();
			// 5 % of 1,000 a month
			Assert.All(sim.Units, u => Assert.Equal(12 * 50, Enumerable.Range(0, 12).Sum(m => u.months[m].expenses.Sum()), 6));
		}

		[Fact]
		public void ALineMustNotBranch()
		{
			var start = new DateTime(2026, 1, 1);
			var model = Model(Document(), start);
			var buy = model.Layers[0].NodeList.First(x => x.SpeciesName == "Buy");
			var second = Node(model, "Building", 100, 300, 100, 100);
			model.Layers[0].EdgeList.Add(new EdgeObj(new AnchorPoint(buy, 0), new AnchorPoint(second, 0), ShapeTemplate.OnlyInstance.species["Link"]));
			var sim = new norlebex.Immo.Simulation.Simulator(model, null, start);
			Assert.Contains("Bifurcation", Assert.Throws<InvalidOperationException>(() => sim.Initialize()).Message);
		}

		/// <summary>The program's text for credit names (Stringtable "VC.FormatKredit").</summary>
		class Texts : ILocalizeString
		{
			public string this[string key] => key == "VC.FormatKredit" ? "Kredit {0}" : key;
		}

		/// <summary>The measures inventory the valuation part of the frame reads (in the program another extension adds it).</summary>
		class MassnahmenExtension : Extension
		{
			public MassnahmenExtension() => AddSpecification(norlebex.Massnahmen.MN.MASSNAHMEN.DefaultSpecification("Massnahmeinventar"));
		}

		static teldarel.data.JAConfig.JAData D(string name, string formula = null) => new teldarel.data.JAConfig.JAData { name = name, formula = formula };

		/// <summary>The property document with one actual and one plan year and the statement positions the property effects write.</summary>
		static IDocument FrameDocument(DateTime start)
		{
			Document();
			var central = Central.Instance;
			if (central.Settings().Get<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName) == null)
			{
				var qm = new Evdavik.Sim.QuantilManager();
				qm.AddDefinition(new Evdavik.Sim.QuantilDefinition("Verkehrswert", true, true, false, false, false, false));
				central.Get<ISettingsRegister>(My.SettingsRegister).AddDefinition(new UserSettingsDefinition<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName.Name, SettingsScope.User, qm));
			}
			const string positionen = "umsatz materialaufwand EBIT=umsatz-materialaufwand ErgebnisVorSteuer=EBIT steuersatz EuESteuern=ErgebnisVorSteuer*steuersatz "
				+ "eigenkapital liquideMittel verbindlichkeitenBanken zinsaufwendungen ImpliziterZinssatz bilanzgewinn nettobankverbindlichkeiten pensionsrueckstellungen "
				+ "langfristigeBankverbindlichkeiten kurzfristigeBankverbindlichkeiten aoaufwendungen gesamtflaeche vermieteteflaeche Kaltmiete RealNK PauschalNK MoeglicherUmsatz "
				+ "BewirtschaftungskostenOut Verkehrswert Beleihungswert BilanzwertGebaeude BilanzwertErwerbsnebenkosten afaImmo Bodenrichtwert BilanzwertGrundstueck "
				+ "BilanzwertVerkauftGebaeude BilanzwertVerkauftGrundstueck BilanzwertVerkauftErwerbsnebenkosten Verkaufsnebenkosten Verkaufserloes verbindlichkeitenLuLBau geleisteteAnzahlungenSA Finanzrating NonDispoVerbindlichkeitenExtern=langfristigeBankverbindlichkeiten "
				+ "aoertraege forderungenLuL sonstPassiva zinsaufwendungenNonDispo zinsaufwendungenDispo zinsertraegeLiMi verbindlichkeitenBankenGesamt=langfristigeBankverbindlichkeiten+kurzfristigeBankverbindlichkeiten Resterloes zinsaehnlicheaufwendungen "
				+ "betriebsnotwendigesVermoegenCE eigenkapitalquote EigenkapitalrenditeNachSteuern FesteAusschuettung GKR_ROCE Gewinnvortrag unsichereAusschuettung";
			var cfg = new teldarel.MJPlanung.JAConfigN
			{
				DatenList = new[] { new teldarel.data.JAConfig.DataSection { name = "Basis", data = positionen.Split(' ').Select(n => n.Contains("=") ? D(n.Split('=')[0], n.Split('=')[1]) : D(n)).ToArray() } },
			};
			// positions that take additions: damages of the building risks, the overdraft's liquidity balancing
			foreach (var n in new[] { "aoaufwendungen", "liquideMittel", "Resterloes" })
			{
				var add = new System.Xml.XmlDocument().CreateAttribute("Add");
				add.Value = "true";
				cfg.DatenList[0][n].attributes = new[] { add };
			}
			teldarel.data.GlobalTemplates.Templates = Evdavik.Aggr.TemplateLoader.Build(cfg);
			var t = new DocTemplate();
			t.RegisterExtension(new teldarel.uprofil.data.JAExtension());
			t.RegisterExtension(new teldarel.uprofil.data.ACExtension());
			t.RegisterExtension(new norlebex.Risiken.RisikoExtension());
			t.RegisterExtension(new norlebex.KreditSpiegel.KreditspiegelExtension());
			t.RegisterExtension(new norlebex.Risikofaktor.RisikofaktorExtension());
			t.RegisterExtension(new MassnahmenExtension());
			t.RegisterExtension(new ImmoExtension());
			var doc = new XMLBasedDocument(t);
			var ist = doc.Get(teldarel.data.JA.ISTJAHRESABSCHLUESSE); ist.Clear(true); // in place of the new document's year
			var ja = ist.CreateJahresabschluss(); ja["umsatz"] = 1000; ja.enddate = start.AddDays(-1); ist.Add(ja);
			var plan = doc.Get(teldarel.data.JA.PLANJAHRESABSCHLUESSE); plan.Clear(true);
			var p = plan.CreateJahresabschluss(); p["umsatz"] = 1100; p.enddate = start.AddYears(1).AddDays(-1); plan.Add(p);
			// the interest rate factor the interest on liquid funds is computed with
			Evdavik.TimeSeries.TSSetup.SysDefinitions = new Evdavik.TimeSeries.Data.RFSysDefinitions(new Evdavik.TimeSeries.ITSDef[] {
				new Evdavik.TimeSeries.RFDef { ID = "EUR12M", label = "EUR 12M", group = "zins" } });
			Evdavik.TimeSeries.TSSetup._Definitions = () => Evdavik.TimeSeries.TSSetup.SysDefinitions;
			// the factor follows the program's default process (a random walk with normal noise, taken directly)
			if (Evdavik.TimeSeries.RFProcess.GetProcess("RandomWalk") == null) Evdavik.TimeSeries.RFProcess.Register(new Evdavik.TimeSeries.RFRandomWalk());
			if (Evdavik.TimeSeries.RFProcess.GetEpsProcess("Normal") == null) Evdavik.TimeSeries.RFProcess.RegisterEps(new Evdavik.TimeSeries.Processes.EpsProcesses.RFNormal());
			if (Evdavik.TimeSeries.RFProcess.GetXProcess("Direct") == null) Evdavik.TimeSeries.RFProcess.RegisterX(new Evdavik.TimeSeries.RFProcessDirect());
			central.Set(Evdavik.Sole.Translator, (ILocalizeString)new Texts());
			// a run ends in insolvency when the company is over-indebted
			doc.Get(Evdavik.Aggr.SimResult.AC).AbortCondition = "Ueberschuldung";
			// the credits: an overdraft line (the interest computation needs one) and a 10-year annuity loan
			var kredite = doc.Get(norlebex.KreditSpiegel.KS.Kredite);
			kredite.AddKredit(new norlebex.KreditSpiegel.BaseKredit { id = "KK", bezeichnung = "Kontokorrent", nominal = 50000, anfang = start, kalender = "30/360",
				Phasen = new norlebex.KreditSpiegel.KreditPhase[] { new norlebex.KreditSpiegel.PhaseDispo { TotalLength = new norlebex.Divers.DaySpan(10, 0, 0), zins = new norlebex.Risikofaktor.ZinsDefinition(0.08), uezins = new norlebex.Risikofaktor.ZinsDefinition(0.12) } } });
			kredite.AddKredit(new norlebex.KreditSpiegel.BaseKredit { id = "D1", bezeichnung = "Darlehen", nominal = 150000, anfang = start, kalender = "30/360",
				Phasen = new norlebex.KreditSpiegel.KreditPhase[] { new norlebex.KreditSpiegel.PhaseAnnuitaet { TotalLength = new norlebex.Divers.DaySpan(10, 0, 0), Zinssatz = new norlebex.Risikofaktor.ZinsDefinition(0.05) } } });
			central.Set(Only.CurrentDocumentInformation, (IDocumentInformation)new Evdavik.BasicApp.CurrentDocument { Document = doc });
			return doc;
		}

		[Fact]
		public void FrameSimulatesThePropertyDocument()
		{
			var start = new DateTime(2026, 1, 1);
			var doc = FrameDocument(start);
			Model(doc, start);
			var settings = new Evdavik.Framework.Simulation.SimSettings(20, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.95 }));
			var run = new Evdavik.Aggr.RunSimulation(new norlebex.Immo.Simulation.ImmoFrame(), doc, settings);
			run.Run();
			if (run.Error != null) throw new Exception("run failed", run.Error);
			var f = run.Ergebnisse;
			// the annuity loan of 150,000 at 5 %: 138,074.31 left after the first year, 125,552.34 after the second
			Assert.Equal(138074.31, f.Result["Kredit_2_Rest", 0, 0].mw, 2);
			Assert.Equal(125552.34, f.Result["Kredit_2_Rest", 1, 0].mw, 2);
			Assert.Equal(150000, f.Result["Kredit_2_RestMax", 0, 0].mw, 6);
			// the property's emergency value (240,000) covers it: full recovery, no loss
			Assert.Equal(240000, f.Result["Notverkehrswert", 0, 0].mw, 6);
			Assert.Equal(1, f.Result["Kredit_2_RFQ", 0, 0].mw, 6);
			Assert.Equal(0, f.Result["Kredit_2_Ausfall", 0, 0].mw, 6);
			// alternative 1 ("Betrieb") holds the runs without insolvency
			Assert.Equal(138074.31, f.Result["Kredit_2_Rest", 0, 1].conditionalmw.Value, 2);
		}

		[Fact]
		public void ARentFreeStartIntoTheNextYearChargesTheColdRentCostAlikeInEveryRun()
		{
			var start = new DateTime(2026, 1, 1);
			var doc = FrameDocument(start);
			Central.Instance.Settings().Get<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName).AddDefinition(new Evdavik.Sim.QuantilDefinition("BewirtschaftungskostenOut", true, false, false, false, false, false));
			var model = Model(doc, start);
			// the first 18 months rent-free, a cost of 5 % of the cold rent a month
			model.prototypes[0].Rent.phases.Insert(0, new RentPrice { Duration = 18, Kaltmiete = new Evdavik.Distribution.Cabinet { FixedValue = 0 } });
			model.costdefinitions.Add(new CostDef { cid = "Verwaltung", scale = ReferenceScale.BaseRent, recurrence = Recurrence.monthly });
			model.prototypes[0].Costs.Add(new Cost { cid = "Verwaltung", price = new Evdavik.Distribution.Cabinet { FixedValue = 0.05 } });
			var settings = new Evdavik.Framework.Simulation.SimSettings(20, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.95 }));
			var run = new Evdavik.Aggr.RunSimulation(new norlebex.Immo.Simulation.ImmoFrame(), doc, settings);
			run.Run();
			if (run.Error != null) throw new Exception("run failed", run.Error);
			// in every run each month of both years is charged on the rent of 1,000 (100 m² at 10 EUR) paid from month 18
			Assert.Equal(2 * 12 * 0.05 * 1000, run.Ergebnisse.Result["BewirtschaftungskostenOut", 0, 0].mw, 6);
			Assert.Equal(2 * 12 * 0.05 * 1000, run.Ergebnisse.Result["BewirtschaftungskostenOut", 1, 0].mw, 6);
		}

		[Fact]
		public void EditorInsertsTheNodesOfThePropertyModelIntoTheDocument()
		{
			var doc = Document();
			var node = new ImmoNode { Document = doc };
			var window = (ImmoWindow)node.control();
			using (var form = new Form { Size = new Size(800, 600) })
			{
				form.Controls.Add(window);
				window.Dock = DockStyle.Fill;
				form.Show();
				node.ToForm();
				var graph = Find<ImmoGraphControl>(window);
				// the template's tools: one insert tool per species
				graph.Manager.Current = graph.Manager["ToolBuilding"];
				var tool = graph.Manager.Current;
				var info = tool.BeginTool(graph, new Point(20, 20));
				tool.EndTool(ref info, new Point(120, 80));

				var model = (ImmoDoc)doc["NORLEBEX.IMMO"];
				var building = Assert.Single(model.Layers[0].NodeList);
				Assert.Equal("Building", building.SpeciesName);
				// a click without dragging puts the node where the mouse was pressed
				Assert.Equal(graph.ControlToDoc(new PointF(20, 20)), building.Location);
				// the building carries the data the simulation reads (costs, risks)
				Assert.True(building.HasTemplate("BuildingCosts") && building.HasTemplate("BuildingRisks"));
				// the new node is selected: the property pane edits its costs with the building cost editor
				Assert.NotNull(Find<BuildingCostControl>(window));
				form.Close();
			}
		}
	}
}
