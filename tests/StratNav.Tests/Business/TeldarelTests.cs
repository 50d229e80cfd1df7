/*
 * Tests the annual-statement side of the program. It covers importing a GuV table from an Excel
 * sheet or an object array, XML round trips of a statement list, EBIT sensitivity, how the rating
 * combines part ratings, and a ratio report rendered from a company-profile document. Config
 * builds the data section and GuV report used throughout, and TemplateLoader.Build turns it into
 * the ist template that Jahresabschluesse lists are created from. Several tests set process-wide
 * state: JAConfig.Instance, GlobalTemplates.Templates and the catalogue in Central. Each test that
 * reads this state therefore sets it itself first.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Framework.Katalog;
using Evdavik.Render;
using Evdavik.ExcImport;
using teldarel.data;
using teldarel.rating;
using teldarel.uprofil.data.Import;
using Xunit;
using JAConfig = teldarel.data.JAConfig;

namespace StratNav.Tests
{
	public class TeldarelTests
	{
		// the program's services (translator, ...) are registered by NavBase.Program's static constructor, as at start-up
		public TeldarelTests() => System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);

		/// <summary>
		/// A data item: with no formula it holds an entered value; with a formula it is computed
		/// from the items the formula names.
		/// </summary>
		static JAConfig.JAData D(string name, string formula = null) => new JAConfig.JAData { name = name, formula = formula };

		/// <summary>A small JA configuration: GuV with sales, material, EBIT and the taxes computed from a rate.</summary>
		static teldarel.MJPlanung.JAConfigN Config() => new teldarel.MJPlanung.JAConfigN
		{
			DatenList = new[] { new JAConfig.DataSection { name = "Ist", data = new[] {
				D("umsatz"), D("materialaufwand"), D("EBIT", "umsatz-materialaufwand"), D("ErgebnisVorSteuer", "EBIT"),
				D("steuersatz"), D("EuESteuern", "ErgebnisVorSteuer*steuersatz"),
				D("EuESteuerFuerImport"), D("SteuersatzFuerImport", "EuESteuerFuerImport/ErgebnisVorSteuer") } } },
			ReportList = new[] { new JAConfig.TableReportInfo { name = "GuV", lines = new[] {
				new JAConfig.ReportLine("umsatz", "{0}") { Childs = new[] { new JAConfig.ReportLine("materialaufwand", "{0}") } },
				new JAConfig.ReportLine("EBIT", "{0}"), new JAConfig.ReportLine("EuESteuern", "{0}") } } },
		};

		/// <summary>
		/// Opens the file in the instance from GetExcel, then selects it by bare file name, sheet
		/// JA and the range text, and returns the cells as object[,].
		/// </summary>
		static object[,] ExcelTable(string file, string range)
		{
			var exc = SelectExcelTable.GetExcel();
			exc.Workbooks.Open(file);
			using (var f = new SelectExcelTable(exc))
			{
				f.Workbookname = Path.GetFileName(file);
				f.Worksheetname = "JA";
				f.Range.Text = range;
				return f.ImportedTable();
			}
		}

		[Fact]
		public void AnnualStatementsAreImportedFromExcel()
		{
			var file = Path.Combine(Path.GetTempPath(), "teldarel-ja.xlsx");
			using (var wb = new ClosedXML.Excel.XLWorkbook())
			{
				var ws = wb.AddWorksheet("JA");
				// Row 2 is the header, with labels in A and one year per column. Rows 3 to 6
				// follow the report lines in order, because the labels differ from the item names.
				ws.Cell("A2").Value = "Position"; ws.Cell("B2").Value = "2022"; ws.Cell("C2").Value = "2023";
				ws.Cell("A3").Value = "Umsatz"; ws.Cell("B3").Value = 800; ws.Cell("C3").Value = 1000;
				ws.Cell("A4").Value = "Material"; ws.Cell("B4").Value = 300; ws.Cell("C4").Value = 400;
				ws.Cell("A5").Value = "EBIT"; ws.Cell("B5").Value = 500; ws.Cell("C5").Value = 600;
				ws.Cell("A6").Value = "Steuern"; ws.Cell("B6").Value = 100; ws.Cell("C6").Value = 150;
				wb.SaveAs(file);
			}
			var cfg = Config();
			// AllLines includes the child line: umsatz, materialaufwand, EBIT and EuESteuern, four
			// lines in all.
			var lines = cfg.Reports["GuV"].AllLines.ToList();
			// Four lines plus the header row give A2:C6.
			var table = ExcelTable(file, "A2:C" + (lines.Count + 2));
			var ist = new Jahresabschluesse(TemplateLoader.Build(cfg).isttemplate);

			// Column 0 holds the labels. Columns 1 and 2 are the years, and 2021 + column gives
			// year ends in 2022 and 2023.
			for (int column = 1; column < table.GetLength(1); column++)
			{
				var ja = ist.CreateJahresabschluss();
				// Convert returns the cells it could not take; an empty list means all of them
				// converted.
				Assert.Empty(new ImportJahresabschluss2(ja, table, column, lines).Convert());
				ja.enddate = new DateTime(2021 + column, 12, 31);
				ist.Add(ja);
			}

			var j = ist.letzter();
			Assert.Equal("2023", j.bezeichnung);
			Assert.Equal(600, j["EBIT"], 9);
			// the taxes are not writeable: the import sets the rate so that they come out as imported
			Assert.Equal(0.25, j["steuersatz"], 9);
			Assert.Equal(150, j["EuESteuern"], 9);
			// Vorjahr of the 2023 statement is the 2022 one imported from column 1.
			Assert.Equal(800, j.Vorjahr["umsatz"], 9);
		}

		[Fact]
		public void ImportReportsCellsThatAreNoNumbers()
		{
			var cfg = Config();
			var lines = cfg.Reports["GuV"].AllLines.ToList();
			var ja = new Jahresabschluesse(TemplateLoader.Build(cfg).isttemplate).CreateJahresabschluss();
			// Only "viel" is not a number; null and 0.0 count as values, not errors.
			var table = new object[,] { { "Position", "2023" }, { "Umsatz", "viel" }, { "Material", 5.0 }, { "EBIT", null }, { "Steuern", 0.0 } };

			var errors = new ImportJahresabschluss2(ja, table, 1, lines).Convert();

			// Line is the table row of the bad cell and Member the item of the report line it maps
			// to.
			Assert.Equal(new[] { 1 }, errors.Select(e => e.Line).ToArray());
			Assert.Equal("umsatz", errors[0].Member);
			// The bad cell does not stop the import of the others.
			Assert.Equal(5, ja["materialaufwand"], 9);
			// a sheet of zeros only is reported
			var zeros = new object[,] { { "Position", "2023" }, { "Umsatz", 0.0 }, { "Material", null }, { "EBIT", null }, { "Steuern", 0.0 } };
			// A table of only zeros and nulls gives exactly one error, with this message.
			Assert.Equal("Import consists of Zeros only", new ImportJahresabschluss2(ja, zeros, 1, lines).Convert().Single().Message);
		}

		[Fact]
		public void StatementsAreSavedAndLoadedWithTheDocument()
		{
			var template = TemplateLoader.Build(Config()).isttemplate;
			var ist = new Jahresabschluesse(template);
			foreach (var year in new[] { 2022, 2023 })
			{
				var ja = ist.CreateJahresabschluss();
				ja.enddate = new DateTime(year, 12, 31);
				// umsatz 1022 and 1023 make each year recognisable after loading.
				ja["umsatz"] = year - 1000;
				ist.Add(ja);
			}
			// the document stores a member with XmlSerializer (Evdavik.Documents.XmlConverter)
			var ser = new System.Xml.Serialization.XmlSerializer(typeof(Jahresabschluesse));
			var text = new StringWriter();
			ser.Serialize(text, ist);

			var loaded = (Jahresabschluesse)ser.Deserialize(new StringReader(text.ToString()));
			// The loaded list gets its template back before any value is read from it.
			loaded.Template = template; // as JAExtension.AfterLoadData does

			Assert.Equal(2, loaded.Count);
			Assert.Equal(1023, loaded.letzter()["umsatz"], 9);
			Assert.Equal(1022, loaded.letzter().Vorjahr["umsatz"], 9);
			// erster is the earliest statement; its bezeichnung survives the round trip.
			Assert.Equal("2022", loaded.erster().bezeichnung);
		}

		[Fact]
		public void SensitivityIsTheChangeOfEbitForOnePercentMoreOfADriver()
		{
			var cfg = Config();
			// Two drivers: menge acts on umsatz and material on materialaufwand; no others are
			// defined.
			cfg.Wirkungsdefinition.schwankungen = new[]
			{
				new SchwankungsDefinition { NameText = "menge", wirkungen = new[] { new WirkungsPosition { Position = "umsatz" } } },
				new SchwankungsDefinition { NameText = "material", wirkungen = new[] { new WirkungsPosition { Position = "materialaufwand" } } },
			};
			// The shared configuration instance carries the drivers defined above.
			teldarel.MJPlanung.JAConfig.Instance = cfg;
			var ja = new Jahresabschluesse(TemplateLoader.Build(cfg).isttemplate).CreateJahresabschluss();
			ja["umsatz"] = 1000;
			ja["materialaufwand"] = 400;

			// EBIT is 1000 - 400 = 600. One percent more umsatz adds 10, and one percent more
			// materialaufwand costs 4.
			var s = new teldarel.uprofil.data.SensitivitaetsAnalyse(ja, new PlanParameter(), null, null).SensitivitaetEBIT();

			// menge, preis, material, personal, sonstiges, zins: EBIT 600 -> 610 and 596
			Assert.Equal(new[] { 10 / 600.0, 0, -4 / 600.0, 0, 0, 0 }.Select(v => Math.Round(v, 9)), s.Values.Select(v => Math.Round(v, 9)));
			// After the analysis the statement's own EBIT is still 600.
			Assert.Equal(600, ja["EBIT"], 9);
		}

		/// <summary>Part ratings (1 best .. 5 worst) and weights of a small company, as the rating cockpit reads them from its document.</summary>
		class SmallCompany : BaseRatingData
		{
			public SmallCompany() : base(new GesamtRating1(), null) { }
			public override MehrjahresFinanzrating Finanzrating() => null;
			public override float Finanzkennzahlen => 3;
			/// <summary>
			/// The PoD is computed by the base class's m_bgr from the part values below.
			/// </summary>
			public override float PoD() => m_bgr.PoD(this);
			public override Jahresabschluss ReferenceYear() => null;
			public override Jahresabschluss NextYear() => null;
			public override Risiko[] risiken() => new Risiko[0];
			/// <summary>
			/// The weights 0.4 + 0.2 + 0.3 + 0.1 add up to 1.
			/// </summary>
			public override Zukunftspotential ZukunftspotentialGewicht()
			{
				var z = new Zukunftspotential();
				z["erfolgspotentiale"] = 0.4; z["banken"] = 0.2; z["finanzen"] = 0.3; z["branchen"] = 0.1;
				return z;
			}
			public override float bankbeziehung => 1;
			public override float branchen => 4;
			public override float erfolgspotentiale => 2;
			public override bool MitRisiken => true;
			/// <summary>
			/// Risiko15 is the r of the PoD formula in the test.
			/// </summary>
			public override float Risiko15 => 2;
			public override RatingTuning Tuning => new RatingTuning();
		}

		[Fact]
		public void OverallRatingCombinesPartRatingsAndRisk()
		{
			var options = (RisikoOptions)Evdavik.Aggr.SimOptions.RisikoOptions();
			options.BadInfluence = 3;
			options.BadInfluenceWeight = 0.5;
			var rd = new SmallCompany();

			// the industry rating 4 lies above BadInfluence 3 and counts as 4.5
			float z = rd.Zukunftspotential15();
			// 0.8 + 0.2 + 0.9 + 0.45 = 2.35, from erfolgspotentiale 2, bankbeziehung 1,
			// Finanzkennzahlen 3 and branchen lifted to 4.5. Since 2.35 exceeds r = 2, Max picks z
			// and the PoD's input is (2.35 + 2 + 2.35) / 3, about 2.233.
			Assert.Equal(2 * 0.4 + 1 * 0.2 + 3 * 0.3 + 4.5 * 0.1, z, 5);
			// PoD = (Max(r, z) + r + z) / 3 on the R15 scale
			Assert.Equal(BaseRatingData.R15_To_P((z + 2 + z) / 3), rd.PoD(), 5);
		}

		/// <summary>
		/// Catalogue stub that knows only TELDAREL.BKZ, answered with industry figures that have no
		/// size classes. Any other name gives null, and adding or clearing does nothing.
		/// </summary>
		class Katalog : IKatalog
		{
			public T Get<T>(string name) where T : class => name == "TELDAREL.BKZ" ? new Branchenkennzahlen { groessen = new Branchengroesse[0] } as T : null;
			public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
			public bool ContainsElement(string key) => key == "TELDAREL.BKZ";
			public void AddRange(IEnumerable<IKatalogElement> elements) { }
			public void Add(IKatalogElement element) { }
			public void Clear() { }
			public IKatalogElement this[IDType<Cat> key] => null;
			public IEnumerable<IKatalogElement> Elements => new IKatalogElement[0];
		}

		/// <summary>A company-profile document (JA and Allg extensions) with the actual years 2024 and 2025;
		/// the configuration adds the return on sales, the adjustment switch and a ratio report "Kennzahlen".</summary>
		static IDocument Dokument()
		{
			var cfg = Config();
			// Adds Umsatzrendite = ErgebnisVorSteuer / umsatz, and the bool parameter
			// BereinigungIMM declared through an XML attribute type=bool.
			cfg.DatenList = cfg.DatenList.Concat(new[] { new JAConfig.DataSection { name = "Basis", data = new[] { D("Umsatzrendite", "ErgebnisVorSteuer/umsatz") } },
				new JAConfig.DataSection { name = "Parameter", data = new[] { new JAConfig.JAData { name = "BereinigungIMM", attributes = new[] { Attribute("type", "bool") } } } } }).ToArray();
			// The Kennzahlen report: two text-only lines with empty item names, then the
			// Umsatzrendite line.
			cfg.ReportList = cfg.ReportList.Concat(new[] { new JAConfig.TableReportInfo { name = "Kennzahlen", lines = new[] {
				new JAConfig.ReportLine("", "Kennzahlen"), new JAConfig.ReportLine("", "nicht bereinigt"), new JAConfig.ReportLine("Umsatzrendite", "{0}") } } }).ToArray();
			// Configuration, templates and catalogue are all set before the document and its
			// extensions are created.
			teldarel.MJPlanung.JAConfig.Instance = cfg;
			GlobalTemplates.Templates = TemplateLoader.Build(cfg);
			Evdavik.Central.Instance.Set(Evdavik.Sole.Catalog, (Evdavik.IReadOnlyCatalog)new Katalog());
			var t = new DocTemplate();
			t.RegisterExtension(new teldarel.uprofil.data.JAExtension());
			t.RegisterExtension(new norlebex.Unternehmen.AllgExtension());
			var doc = new XMLBasedDocument(t);
			doc.Get(JA.JAPARAMETER).set_ItemObject("BereinigungIMM", true);
			doc.Get(JA.ISTJAHRESABSCHLUESSE).Clear(true); // in place of the new document's year
			// Both tuples go to the ist list. 2024 has EBIT 1000 - 600 = 400, and 2025 has 1200 -
			// 900 = 300.
			foreach (var (list, year, umsatz, material) in new[] { (JA.ISTJAHRESABSCHLUESSE, 2024, 1000, 600), (JA.ISTJAHRESABSCHLUESSE, 2025, 1200, 900) })
			{
				var ja = doc.Get(list).CreateJahresabschluss();
				ja.enddate = new DateTime(year, 12, 31); ja["umsatz"] = umsatz; ja["materialaufwand"] = material;
				doc.Get(list).Add(ja);
			}
			return doc;
		}

		/// <summary>
		/// An XmlAttribute can only be created through an owner document; this one is thrown away
		/// after the attribute is made.
		/// </summary>
		static System.Xml.XmlAttribute Attribute(string name, string value)
		{
			var a = new System.Xml.XmlDocument().CreateAttribute(name);
			a.Value = value;
			return a;
		}

		[Fact]
		public void RatioReportShowsTheActualYearsAndTheirGrowth()
		{
			var doc = Dokument();
			// jw Ist limits the report to the actual years.
			var node = new norlebex.uprofil.KennzahlenNode { Definition = "Kennzahlen", jw = norlebex.uprofil.Jahresauswahl.Ist, Wbad = true };
			// The report is bound to the document and filled before its first statement is
			// rendered.
			var report = node.GetReport(new ParagraphCreationArguments(false, doc));
			report.SetDocument(doc);
			report.SetData();
			var r = (norlebex.uprofil.RenderJahresabschluesse)report.Statements()[0];
			using (var bmp = new Bitmap(10, 10))
			using (var g = Graphics.FromImage(bmp))
				r.RenderTable(new RenderLayoutArgs(g, 600, 800, 800, true));
			// 400 / 1000 = 40% and 300 / 1200 = 25%, so the change is (25 - 40) / 40 = -37.5%; the
			// pattern accepts either decimal separator.
			string text = r.table.TextString('|');

			// return on sales 40% and 25%: -37.5% in one year
			Assert.Matches(@"Umsatzrendite\|.*\|.*\|-37[.,]5%", text);
		}
	}
}
