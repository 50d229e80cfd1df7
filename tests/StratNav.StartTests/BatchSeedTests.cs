using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The batch valuation of several companies from one Excel table (BatchImportExcel) and the seed switch of Main (-s).</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void BatchImportExcel_ValuesEachCompanyAndWritesTheOverview() => F.Run(typeof(StratNavCommandTests), nameof(Batch_));
		static void Batch_()
		{
			var dir = NewDir();
			// one row a statement: name, date, the GuV and Bilanz report lines of the JAConfig, payout ratio, growth;
			// a company's next row with the same name is its plan year
			var cfg = (teldarel.MJPlanung.JAConfigN)_AggrServicesExtension.JAConfig(Central.Instance.Catalog());
			var lines = cfg.Reports["GuV"].lines.Concat(cfg.Reports["Bilanz"].lines).Select(l => l.formatcontent1).ToArray();
			var xlsx = Path.Combine(dir, "batch.xlsx");
			int width = lines.Length + 3;
			using (var wb = new ClosedXML.Excel.XLWorkbook())
			{
				var ws = wb.AddWorksheet("Batch");
				ws.Cell(1, 1).Value = "Name"; ws.Cell(1, 2).Value = "Stichtag";
				var rows = new (string name, int year, double scale)[] { ("Alpha", 2024, 1), ("Alpha", 2025, 1.1), ("Beta", 2024, 2) };
				for (int r = 0; r < rows.Length; r++)
				{
					ws.Cell(r + 2, 1).Value = rows[r].name;
					ws.Cell(r + 2, 2).Value = new DateTime(rows[r].year, 12, 31).ToOADate();
					for (int i = 0; i < lines.Length; i++) ws.Cell(r + 2, 3 + i).Value = 100 * (lines.Length - i) * rows[r].scale;
					ws.Cell(r + 2, lines.Length + 2).Value = 0.3; // payout ratio (ImportExcelBatch reads it from the last report line's column)
					ws.Cell(r + 2, lines.Length + 3).Value = 0.05; // growth
				}
				wb.SaveAs(xlsx);
			}
			// the companies are valued in the current document: a new one with an overdraft line (the valuation with loans needs one)
			// and a measure in mix 1 (the overview reads alternative 1, the first mix with instruments)
			NewDocument();
			P.Ui(() =>
			{
				var kr = norlebex.KreditSpiegel.KSSetup.CreateDispo(); NavBase.Program.CurrentDocument.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(kr); kr.OnActivate();
				NavBase.Program.CurrentDocument.Get(norlebex.Massnahmen.MN.MASSNAHMEN).Massnahmen = new[] { new norlebex.Massnahmen.Massnahme { bezeichnung = "Kosten", personalkostenquote = 0.9, Mixe = Mix.Mix1 } };
			});
			var cwd = Environment.CurrentDirectory;
			var options = Evdavik.Aggr.SimOptions.CurrentInstance;
			var loops = options.loops;
			Environment.CurrentDirectory = dir;
			options.loops = 200; // the user's simulation options: a short run
			try
			{
				string done = null;
				P.Answer(ProgramHost.FileDialog(xlsx), f =>
				{
					if (!(f is Evdavik.ExcImport.SelectExcelTable t)) return false;
					t.Range.Text = "A1:" + (char)('A' + width - 1) + "4";
					var tree = ProgramHost.All(f).OfType<TreeView>().First();
					tree.SelectedNode = tree.Nodes[0].Nodes[0];
					return ProgramHost.Press(f, "OK");
				},
				f =>
				{
					if (f is StratNav.Import.FormBatchImport) return false; // each run's progress form closes itself
					// the message box (Mono keeps its text in a field)
					done = f.GetType().GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Where(x => x.FieldType == typeof(string)).Select(x => (string)x.GetValue(f)).FirstOrDefault(x => x == "Fertig");
					f.Close();
					return true;
				});
				Assert.Empty(P.Command("BatchImportExcel", 600));
				Assert.Equal("Fertig", done);
				var ext = P.Ui(() => NavBase.Program.DefaultExtension);
				Assert.True(File.Exists(Path.Combine(dir, "Alpha" + ext)) && File.Exists(Path.Combine(dir, "Beta" + ext)));
				var csv = File.ReadAllLines(Path.Combine(dir, "overview.csv"));
				Assert.Equal(4, csv.Length); // two header lines, a line a company
				foreach (var (line, name) in csv.Skip(2).Zip(new[] { "Alpha", "Beta" }, (l, n) => (l, n)))
				{
					var cells = line.Split(';');
					Assert.Equal(name, cells[0]);
					Assert.Equal(csv[0].Split(';').Length, cells.Length); // every year of the header, the last one included
					var values = cells.Skip(1).Select(c => double.Parse(c, CultureInfo.CurrentCulture)).ToArray();
					Assert.False(double.IsNaN(values[2]), line); // the first year's probability of over-indebtedness in alternative 1
					Assert.InRange(values[0], 1, 5); // the first year's financial rating (class 1..5) in alternative 1
					Assert.False(new[] { values[8], values[9], values[10], values[12] }.Any(double.IsNaN), line); // its EBIT margin, RAC, RORACE and equity coverage (a plan year)
				}
			}
			finally { Environment.CurrentDirectory = cwd; options.loops = loops; }
		}

		/// <summary>A new document (its actual and plan year: revenue 5000, costs 1000 each) with the catalogue's risks, one of them quantified (1000 at p=0.5).</summary>
		static void DocumentWithOneRisk()
		{
			NewDocument();
			P.Ui(() =>
			{
				var doc = NavBase.Program.CurrentDocument; // a new document has an actual and a plan year
				foreach (var ja in new[] { doc.IstJahresabschluesse().letzter(), doc.PlanJahresabschluesse().letzter() })
				{
					foreach (var k in new[] { "Material", "Personal", "Eigenkapital", "Liquiditaet" }) ja[k] = 1000;
					ja["Umsatz"] = 5000;
				}
			});
			Assert.Empty(P.Command("FileGenerateRisk")); // the risks of the catalogue, one of them quantified
			P.Ui(() => { var s = NavBase.Program.CurrentDocument.Risikoinventar().Risiken[0].schaeden[0]; s.haeufigkeit = 0.5; s.Damage.FixedValue = 1000; });
		}

		/// <summary>Main's switch -s&lt;seed&gt; (after the licence check): sets the seed of the program's randomizer.</summary>
		static void SeedAsMainDoes(string seed) => Central.Instance.Get<Evdavik.Destiny.Randomizer>(Evdavik.Destiny.Randomizer.Key).Seed = seed;

		/// <summary>The simulation of the current document as the program runs it (SimulationForm with the default frame, here a configuration's
		/// choice of the single-year frame: one period, one alternative); its mean results.</summary>
		static double[] Simulate()
		{
			var frame = Evdavik.Aggr.SimulationFrame.DefaultStringName;
			Evdavik.Aggr.SimulationFrame.DefaultStringName = "SingleYear";
			var sf = P.Ui(() => { var f = new Evdavik.Aggr.SimulationForm(P.Window, null, null, new Evdavik.Aggr.DefaultObserver()); f.StartIt(Evdavik.Aggr.SimulationForm.sim, NavBase.Program.CurrentDocument); return f; });
			Evdavik.Aggr.SimulationFrame.DefaultStringName = frame;
			Assert.True(sf.FinishedEvent.WaitOne(300000));
			Assert.Null(sf.Run.Error);
			var r = sf.Run.Ergebnisse.Result;
			return Enumerable.Range(0, sf.Run.Ergebnisse.MaxPeriods).SelectMany(y => new[] { "ErgebnisVorSteuer", "Eigenkapital", "Liquiditaet" }.Select(k => r[k, y, 0].mw)).ToArray();
		}

		[Fact]
		public void SeedSwitch_TheSameSeedGivesTheSameSimulation() => F.Run(typeof(StratNavCommandTests), nameof(Seed_));
		static void Seed_()
		{
			DocumentWithOneRisk();
			SeedAsMainDoes("42");
			var first = Simulate();
			SeedAsMainDoes("42");
			Assert.Equal(first, Simulate());
			SeedAsMainDoes("43");
			Assert.NotEqual(first, Simulate());
		}
	}
}
