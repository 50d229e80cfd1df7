using System.Globalization;
using Evdavik;
using System.Linq;
using System.Text.RegularExpressions;
using Evdavik.Services;
using norlebex.KreditSpiegel;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The statements' balance-sheet total, extraordinary positions and premiums.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>"Jahresabschlüsse und Planung" with a measure's residual cost of 50: the GuV lines of "Statische Maßnahmen" (sales less the
		/// expenses, plus the extraordinary result -50) add up to its pre-tax result.</summary>
		[Fact]
		public void GuVReport_ItsLinesAddUpToThePreTaxResultWithAResidualCost() => F.Run(GetType(), nameof(GuVLines_));
		static void GuVLines_()
		{
			Statement();
			P.Ui(() => Doc.Get(norlebex.Massnahmen.MN.MASSNAHMEN).Standard.Restkosten = 50);
			var page = Page("Jahresabschlüsse und Planung");
			double V(string line) => double.Parse(Regex.Match(page, Regex.Escape(line) + @"\s+(?:-?[\d.]+,\d\d €\s+){2}(-?[\d.]+,\d\d) €").Groups[1].Value, new CultureInfo("de-DE"));
			Assert.Equal(-50, V("Außerordentliches Ergebnis"), 6);
			var sum = V("Umsatzerlöse") - new[] { "Materialaufwand", "Personalaufwand", "Sonstige betriebliche Aufwendungen", "Abschreibungen", "Zinsaufwand", "Schäden aus Risiken" }.Sum(V) + V("Außerordentliches Ergebnis");
			Assert.Equal(V("Ergebnis vor Steuern"), sum, 6);
		}
	}

	[Collection("Program2")]
	public class StatementTotalsTests2
	{
		readonly ProgramFixture2 F;
		public StatementTotalsTests2(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>Equity 1,000, cash 1,000, net bank debt 800: the total is 2,800, the equity ratio (statement and economically adjusted) 1,000 / 2,800.</summary>
		[Fact]
		public void EquityRatio_IsEquityOverTheTotal() => F.Run(typeof(StatementTotalsTests2), nameof(EquityRatio_));
		static void EquityRatio_()
		{
			SaniParameterTests.DocumentForTheRestructuring();
			var ja = P.Ui(() => Doc.IstJahresabschluesse().letzter());
			Assert.Equal(2800, P.Ui(() => ja["bilanzsumme"]), 6);
			Assert.Equal(1000.0 / 2800, P.Ui(() => ja["eigenkapitalquote"]), 9);
			Assert.Equal(1000.0 / 2800, P.Ui(() => ja["eigenkapitalquotewirtschaftlichbereinigt"]), 9);
		}

		/// <summary>A risk (1,000 at p = 1) and an insurance "Feuer": the restructuring run ("Ohne" / "Mit Sanierung") ends, each alternative's
		/// pre-tax result the one without the insurance (the run records a premium of 0 for an insurance no risk is assigned to).</summary>
		[Fact]
		public void Premium_TheRunWithAnInsuranceEnds() => F.Run(typeof(StatementTotalsTests2), nameof(Premium_));
		static void Premium_()
		{
			SaniParameterTests.DocumentForTheRestructuring();
			P.Ui(() => { var s = Doc.Risikoinventar().Risiken[0].schaeden[0]; s.haeufigkeit = 1; s.Damage.FixedValue = 1000; });
			double[] PreTax()
			{
				P.Ui(() => Central.Instance.Get<Evdavik.Destiny.Randomizer>(Evdavik.Destiny.Randomizer.Key).Seed = "42");
				var run = StratNavCommandTests.SimulateCommand(100);
				Assert.Null(run.Error);
				return new[] { run.Ergebnisse.Result["ErgebnisVorSteuer", 0, 0].mw, run.Ergebnisse.Result["ErgebnisVorSteuer", 0, 1].mw };
			}
			var ohne = PreTax();
			P.Ui(() => Doc.Get(norlebex.Risiken.RI.Versicherungen).Add(new Versicherung { kategorie = 1, police = "Feuer", DeckungssummeSng = 50000 }));
			Assert.Equal(ohne, PreTax());
		}
	}

	[Collection("Program3")]
	public class StatementTotalsTests3
	{
		readonly ProgramFixture3 F;
		public StatementTotalsTests3(ProgramFixture3 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		/// <summary>A new document with equity 400,000, cash 80,000, pensions 50,000 and net bank debt 220,000 in its actual and plan year
		/// (sales 800,000, material 300,000, other 80,000), an overdraft line and the property of ImmoSimulationTests.</summary>
		static void Document()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() })
					foreach (var (n, v) in new[] { ("Umsatz", 800000.0), ("Material", 300000.0), ("Sonstiges", 80000.0), ("Eigenkapital", 400000.0), ("Liquiditaet", 80000.0),
						("pensionsrueckstellungen", 50000.0), ("nettobankverbindlichkeiten", 220000.0) })
						ja[n] = v;
				Doc.Get(KS.Kredite).AddKredit(KSSetup.CreateDispo());
				ImmoSimulationTests.Property(Doc.PlanJahresabschluesse()[0].startdate);
			});
		}

		/// <summary>The total is equity, pensions, net bank debt and cash, 750,000: the equity ratio is 400,000 / 750,000.</summary>
		[Fact]
		public void EquityRatio_IsEquityOverTheTotal() => F.Run(typeof(StatementTotalsTests3), nameof(EquityRatio_));
		static void EquityRatio_()
		{
			Document();
			var ja = P.Ui(() => Doc.IstJahresabschluesse().letzter());
			Assert.Equal(750000, P.Ui(() => ja["bilanzsumme"]), 6);
			Assert.Equal(400000.0 / 750000, P.Ui(() => ja["eigenkapitalquote"]), 9);
		}

		/// <summary>A building risk "Wasserschaden" (p = 1, 5,000) on the property's building: the run's pre-tax result of the first year is lower by 5,000.</summary>
		[Fact]
		public void BuildingRisk_LowersThePreTaxResultByItsLoss() => F.Run(typeof(StatementTotalsTests3), nameof(BuildingRisk_));
		static void BuildingRisk_()
		{
			Document();
			double PreTax()
			{
				var run = StratNavCommandTests.SimulateCommand(100);
				Assert.Null(run.Error);
				return run.Ergebnisse.Result["ErgebnisVorSteuer", 0, 0].mw;
			}
			var ohne = PreTax();
			P.Ui(() => ((norlebex.Immo.ImmoDoc)Doc["NORLEBEX.IMMO"]).Layers[0].NodeList.Cast<Evdavik.Graph.NodeObj>().Single(n => n.SpeciesName == "Building")
				.set_ItemObject("BuildingRisks", new norlebex.Immo.BuildingRiskList { new norlebex.Immo.BuildingRisk { wkt = 1, description = "Wasserschaden", damage = new Evdavik.Distribution.Cabinet { FixedValue = 5000 } } }));
			Assert.Equal(ohne - 5000, PreTax(), 6);
		}
	}
}
