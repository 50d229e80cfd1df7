/*
 * Tests the risk-register import from a 30-column table, the department catalogue, the report tree
 * and a full simulation through DravonixFrame. Catalogue deserializes a one-Ressort XML catalogue
 * and publishes it in Central through a stub, so each call replaces the shared catalogue for later
 * tests. Row and Table build the import's input. Dokument prepares settings, distributions,
 * risk-factor definitions, templates, extensions and planning years in a fixed order, then imports
 * the rows and adds them to the document's risk inventory. The simulation and money-market tests
 * run on that document.
 */
using System.Collections.Generic;
using System.Linq;
using Dravonix;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Framework.Katalog;
using Evdavik.GlobalRes;
using Evdavik.Intern;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>055 Dravonix: the risk-register import checked against the department catalogue, the report tree by ErgebnisType.</summary>
	public class DravonixTests
	{
		/// <summary>
		/// The stub answers only the key "Dravonix.Ressorts". Every other lookup gives null or
		/// nothing, and the adding methods drop their input.
		/// </summary>
		class Katalog : IKatalog
		{
			public TalneTroKatalog Ressorts;
			public T Get<T>(string name) where T : class => name == "Dravonix.Ressorts" ? Ressorts as T : null;
			public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
			/// <summary>
			/// ContainsElement stays false while Ressorts is unset.
			/// </summary>
			public bool ContainsElement(string key) => key == "Dravonix.Ressorts" && Ressorts != null;
			public void AddRange(IEnumerable<IKatalogElement> elements) { }
			public void Add(IKatalogElement element) { }
			public void Clear() { }
			public IKatalogElement this[IDType<Cat> key] => null;
			public IEnumerable<IKatalogElement> Elements => new IKatalogElement[0];
		}

		// the first Ressort of the catalogue shipped in 079_StratNav/config/Dravonix.Ressorts.xml
		const string Xml = "<TalneTro><Ressort name=\"R1\" Label=\"Ressort 1\"><HA name=\"HA1\" Label=\"Hauptabteilung 1\">"
			+ "<Abteilung name=\"A1\" Label=\"Abteilung 1\" /></HA></Ressort></TalneTro>";

		static TalneTroKatalog Catalogue()
		{
			var k = (TalneTroKatalog)new System.Xml.Serialization.XmlSerializer(typeof(TalneTroKatalog)).Deserialize(new System.IO.StringReader(Xml));
			// Central.Instance is shared state, so this stub replaces whatever catalogue an
			// earlier test set.
			Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)new Katalog { Ressorts = k });
			return k;
		}

		static object[] Row(string abteilung, double wkt, string typ, double min, double plan, double max)
		{
			// The assertion in ImportKeepsValidRowsOfCatalogueDepartments maps the columns this
			// way: 1 is the process ID, 3 the risk ID, 4 the risk name and 7 the department.
			// Column 10 is the probability, 14 the maximum loss, 16 the reputation index, 21 the
			// measure ID and 23 its cost. Column 11 is the distribution type and 12 to 14 are min,
			// plan and max. All other columns stay null.
			var r = new object[30];
			r[0] = 1.0; r[1] = "P1"; r[2] = "Einkauf"; r[3] = "RK1"; r[4] = "Lieferausfall"; r[7] = abteilung;
			r[10] = wkt; r[11] = typ; r[12] = min; r[13] = plan; r[14] = max; r[16] = 3.0;
			r[21] = "M1"; r[22] = "Zweitlieferant"; r[23] = 500.0;
			return r;
		}

		static object[,] Table(params object[][] rows)
		{
			// Each row must have at least 30 entries, since all 30 columns are copied.
			var t = new object[rows.Length, 30];
			for (int i = 0; i < rows.Length; i++) for (int c = 0; c < 30; c++) t[i, c] = rows[i][c];
			return t;
		}

		[Fact]
		public void ImportKeepsValidRowsOfCatalogueDepartments()
		{
			Catalogue();
			// The range A6:AD10 spans five rows and the 30 columns A to AD, one line for each row
			// passed.
			var imp = new DravonixImportExcel(Table(
				Row("A1", 0.2, "", 100, 200, 400),
				Row("X9", 0.2, "", 100, 200, 400),     // department not in the catalogue
				Row("A1", 1.5, "", 100, 200, 400),     // probability above 1
				Row("A1", 0.2, "", 300, 200, 400),     // triangle min above plan
				Row("A1", 0.2, "G", 300, 0, 400)), "A6:AD10"); // uniform: plan ignored
			imp.Run();
			// Three rows are rejected: the unknown department, the probability 1.5, and min 300
			// above plan 200. The uniform row is kept although its plan 0 lies below min 300.
			Assert.Equal(2, imp.source.Count);
			var x = imp.source[0];
			Assert.Equal(new object[] { "P1", "RK1", "Lieferausfall", "A1", false, 0.2, 400.0, 3.0, "M1", 500.0 },
				new object[] { x.ProzessID, x.RiskID, x.RisikoName, x.Abteilung, x.DoNotUse, x.EintrWahrscheinlkeit, x.FinanzSchadenMax, x.RepIndex, x.MassnahmenID, x.PraeKosten });
			// Type "G" makes the second kept row uniform.
			Assert.True(imp.source[1].Gleichverteilt);
		}

		[Fact]
		public void CatalogueGivesTheTotalOfAllRessorts()
		{
			var k = Catalogue();
			// The extension returns the very instance placed in Central by Catalogue.
			Assert.Same(k, DravonixExtension.Katalog);
			Assert.True(k.ContainsAbteilung("A1"));
			// HA1 is a main department, not an Abteilung, so it is not found.
			Assert.False(k.ContainsAbteilung("HA1"));
			// The last formula, "__AO__", is the total the simulation test compares with the
			// department's result.
			Assert.Equal("__AO__", k.Formulas().Last().Name);
		}

		[Fact]
		public void RessortReportShowsHAReportsOrDepartmentGroups()
		{
			var r = Catalogue().Ressorts[0];
			// ErgebnisType.All gives an HA report node holding the department labelled "Abteilung
			// 1". Ressorts with Abteilungen gives a plain HA group instead, and Ressorts alone
			// gives no child nodes.
			var withHA = new ReportKatalogRessortReport(r, ErgebnisType.All);
			Assert.IsType<ReportKatalogHAReport>(withHA.Nodes[0]);
			Assert.Equal("Abteilung 1", withHA.Nodes[0].Nodes[0].Text);
			var onlyAbt = new ReportKatalogRessortReport(r, ErgebnisType.Ressorts | ErgebnisType.Abteilungen);
			Assert.IsType<ReportKatalogHA>(onlyAbt.Nodes[0]);
			Assert.Empty(new ReportKatalogRessortReport(r, ErgebnisType.Ressorts).Nodes);
		}

		/// <summary>
		/// An empty settings class, only needed as the store handed to SetSettings.
		/// </summary>
		class DravonixTestSettings : System.Configuration.ApplicationSettingsBase { }

		/// <summary>The asset members the frame's asset components read (their extensions are internal to 003).</summary>
		class AssetMembers : Extension
		{
			/// <summary>
			/// Both members are marked AutoCreate, so the document creates them itself.
			/// </summary>
			public AssetMembers()
			{
				AddSpecification(new MemberSpecification("NORLEBEX.Inventar", typeof(norlebex.Assets.AssetStock), "InventoryStock") { AutoCreate = true });
				AddSpecification(new MemberSpecification("NORLEBEX.FMRisiko", typeof(norlebex.Assets.Finanzmarktrisiko), "Finanzmarktrisiko") { AutoCreate = true });
			}
		}

		/// <summary>
		/// Gives a data position with the given name and, when set, the formula that computes it.
		/// </summary>
		static teldarel.data.JAConfig.JAData D(string name, string formula = null) => new teldarel.data.JAConfig.JAData { name = name, formula = formula };

		/// <summary>A document with one actual and two plan years, the Dravonix and money-market-rate extensions and the imported risks.</summary>
		static IDocument Dokument(params object[][] rows)
		{
			// RunClassConstructor runs the static constructor at most once, so repeated calls from
			// several tests are harmless.
			System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
			var central = Central.Instance;
			// Settings and the QuantilManager definition are only added when missing, so Dokument
			// can run in several tests of one process.
			if (central.Settings() == null)
			{
				central.SetInformation(new Evdavik.Intern.StandaloneServiceInformation<ISettingsRegister>(Evdavik.GlobalRes.My.SettingsRegister, () => new Evdavik.GlobalRes.My()));
				Evdavik.GlobalRes.My.SetSettings(central, new DravonixTestSettings());
			}
			if (central.Settings().Get<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName) == null)
				Evdavik.GlobalRes.My.AddDefinition(new UserSettingsDefinition<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName.Name, SettingsScope.User, new Evdavik.Sim.QuantilManager()));
			Catalogue();
			// the distributions the import picks (the program registers them at start)
			var reg = (Evdavik.Distribution.Distributions)central.Get(Evdavik.Distribution.Sole.Distributions);
			if (reg.GetSafe("dreieck") == null) reg.Register(new Evdavik.Distribution.Dreiecksverteilung());
			if (reg.GetSafe("uniform") == null) reg.Register(new Evdavik.Distribution.Gleichverteilung());
			// the program's risk factor definitions (RFConfiguration): the system factor EUR12M
			Evdavik.TimeSeries.TSSetup.SysDefinitions = new Evdavik.TimeSeries.Data.RFSysDefinitions(new Evdavik.TimeSeries.ITSDef[] { new Evdavik.TimeSeries.RFDef { ID = "EUR12M", label = "EUR12M" } });
			Evdavik.TimeSeries.TSSetup._Definitions = () => norlebex.Risikofaktor.RFSetup.CurrentDefinitions;
			// the extensions add to the templates built after them
			central.Set(Evdavik.Properties.TemplateModifierSet.DefaultInstance, (Evdavik.Properties.ITemplateModifierSet)new Evdavik.Properties.TemplateModifierSet());
			// Each space-separated name becomes a position. An entry with "=" is split into name
			// and formula, so EBIT is umsatz minus risikoposition minus
			// KostenORIONIIMassnahmenPraev.
			const string positionen = "umsatz risikoposition KostenORIONIIMassnahmenPraev EBIT=umsatz-risikoposition-KostenORIONIIMassnahmenPraev Geldmarktzins "
				+ "RWReputation ReputationsIndexPlan ReputationsIndexSimuliert RisikoFinanzmarktkrise WachstumBanknotenumlauf MittelzuflussEigenveranlagung "
				+ "WachstumBanknotenumlauf_Min WachstumBanknotenumlauf_Mod WachstumBanknotenumlauf_Max Mittelzufluss_Min Mittelzufluss_Mod Mittelzufluss_Max";
			var cfg = new teldarel.MJPlanung.JAConfigN
			{
				DatenList = new[] { new teldarel.data.JAConfig.DataSection { name = "Basis", data = positionen.Split(' ').Select(n => n.Contains("=") ? D(n.Split('=')[0], n.Split('=')[1]) : D(n)).ToArray() } },
			};
			// The configuration must be in place before TemplateLoader.Build reads it below.
			teldarel.MJPlanung.JAConfig.Instance = cfg;
			var t = new DocTemplate();
			t.RegisterExtension(new teldarel.uprofil.data.JAExtension());
			t.RegisterExtension(new teldarel.uprofil.data.ACExtension());
			t.RegisterExtension(new norlebex.Risiken.RisikoExtension());
			t.RegisterExtension(new norlebex.Risikofaktor.RisikofaktorExtension());
			t.RegisterExtension(new AssetMembers());
			t.RegisterExtension(new GeldmarktzinsExtension());
			t.RegisterExtension(new DravonixExtension());
			// The extensions are loaded after all are registered and before the templates are
			// built, so their additions reach the templates.
			t.LoadExtensions();
			teldarel.data.GlobalTemplates.Templates = Evdavik.Aggr.TemplateLoader.Build(cfg);
			// building the templates locks the set: a fresh one for the extensions of later tests
			central.Set(Evdavik.Properties.TemplateModifierSet.DefaultInstance, (Evdavik.Properties.ITemplateModifierSet)new Evdavik.Properties.TemplateModifierSet());
			var doc = new XMLBasedDocument(t);
			// The extension's document and Central's current document both point to the new
			// document.
			DravonixExtension.m_doc = doc;
			central.Set(Evdavik.Documents.Only.CurrentDocumentInformation, (IDocumentInformation)new Evdavik.BasicApp.CurrentDocument { Document = doc });
			// the factor EUR12M follows the program's default process (a random walk with normal noise)
			if (Evdavik.TimeSeries.RFProcess.GetProcess("RandomWalk") == null) Evdavik.TimeSeries.RFProcess.Register(new Evdavik.TimeSeries.RFRandomWalk());
			if (Evdavik.TimeSeries.RFProcess.GetEpsProcess("Normal") == null) Evdavik.TimeSeries.RFProcess.RegisterEps(new Evdavik.TimeSeries.Processes.EpsProcesses.RFNormal());
			if (Evdavik.TimeSeries.RFProcess.GetXProcess("Direct") == null) Evdavik.TimeSeries.RFProcess.RegisterX(new Evdavik.TimeSeries.RFProcessDirect());
			// These names match the three processes registered just above.
			Evdavik.TimeSeries.TSSetup.DefaultProcesses = new[] { "RandomWalk", "Normal", "Direct" };
			var ist = doc.Get(teldarel.data.JA.ISTJAHRESABSCHLUESSE); ist.Clear(true); // in place of the new document's year
			var ja = ist.CreateJahresabschluss(); ja["umsatz"] = 10000; ja.enddate = new System.DateTime(2025, 12, 31); ist.Add(ja);
			// Two plan years follow, each with umsatz 10000 and ReputationsIndexPlan 2. Plan index
			// 1 is the second of them.
			var plan = doc.Get(teldarel.data.JA.PLANJAHRESABSCHLUESSE); plan.Clear(true);
			for (int y = 2026; y <= 2027; y++)
			{
				var p = plan.CreateJahresabschluss(); p["umsatz"] = 10000; p["ReputationsIndexPlan"] = 2; p.enddate = new System.DateTime(y, 12, 31); plan.Add(p);
			}
			var gmz = (GeldmarktzinsData)doc["NORLEBEX.GMZ"];
			// The triangle 0 / 0.01 / 0.02 has mean (0 + 0.01 + 0.02) / 3 = 0.01.
			gmz.Min = 0.0; gmz.Mod = 0.01; gmz.Max = 0.02;
			// The range ends at row 5 plus the row count, so three rows give A6:AD8.
			var imp = new DravonixImportExcel(Table(rows), "A6:AD" + (5 + rows.Length));
			imp.Run();
			doc.Get(norlebex.Risiken.RI.Risikoinventar).AddRange(imp.source.Select(DravonixCommands.ToRisiko));
			return doc;
		}

		[Fact]
		public void FrameSimulatesTheImportedRisksPerDepartment()
		{
			// losses of 100..400 (mode 200) with 20 % and 50 %, a third risk not used (DoNotUse); each with a measure of 500
			var doc = Dokument(Row("A1", 0.2, "", 100, 200, 400), Row("A1", 0.5, "", 100, 200, 400), Row("A1", 0.5, "", 100, 200, 400));
			// The third imported risk is switched off before the simulator is built.
			doc.Get(norlebex.Risiken.RI.Risikoinventar).Risiken[2].DoNotUse = true;
			var frame = new DravonixFrame();
			var sim = frame.CreateSimulator(doc, new Evdavik.Framework.Simulation.SimSettings(2000, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.95 })));
			// The problem collection is set before Start.
			sim.Problems = new Evdavik.DropZone.Problems();
			sim.Start();
			sim.run();
			var r = sim.Ergebnisse.Result;
			// department: the measures' costs (2 x 500) plus the expected losses 0.2 x 233 + 0.5 x 233
			Assert.InRange(r["__AO__A1"].mw, 1000 + 0.7 * 233 * 0.85, 1000 + 0.7 * 233 * 1.15);
			// With a single department, its result and the total over all departments have the
			// same mean.
			Assert.Equal(r["__AO__A1"].mw, r["__AO__"].mw, 6);
		}

		[Fact]
		public void MoneyMarketRateOfAPlanYearIsTheTriangleMeanPlusTheEUR12MExpectation()
		{
			var doc = Dokument(Row("A1", 0.2, "", 100, 200, 400));
			// EUR12M stays at 2 % (a random walk without noise)
			var eur12m = doc.Get(norlebex.Risikofaktor.RF.RFI).CurrentSzenario["EUR12M"];
			// The parameters are validated against the process chain before sigma and the start
			// value are overwritten.
			eur12m.Chain.Validate(eur12m.Parameter);
			eur12m.Parameter["sigma"] = 0.0;
			eur12m.Parameter["Y", -1, Evdavik.TimeSeries.ParamType.Double] = 0.02;
			// triangle 0 / 1 % / 2 %: mean 1 %, plus the factor's expectation of that plan year
			Assert.Equal(0.03, doc.Get(teldarel.data.JA.PLANJAHRESABSCHLUESSE)[1]["Geldmarktzins"], 6);
		}
	}
}
