using System.Linq;
using Evdavik.Services;
using norlebex.StraPos;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Report parts their host pages render.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>The risk cockpit ends with the risk matrix: expected value (x) against highest loss (y), on the relevance scale's bands.</summary>
		[Fact]
		public void Risikocockpit_ShowsTheRiskMatrix() => F.Run(GetType(), nameof(Risikomatrix_));
		static void Risikomatrix_()
		{
			NewDocument();
			Assert.Empty(P.Command("FileGenerateRisk"));
			P.Ui(() => Doc.Risikorelevanz().wert = 1000000);
			P.Select("Risikocockpit");
			var chart = P.Ui(() => PageStatements().OfType<norlebex.Risiken.RenderRisikomatrix>().Single().chart);
			Assert.Equal("Erwartungswert in €", chart.XAxis.Titel.Text);
			Assert.Equal("Höchstschadenswert in €", chart.YAxis.Titel.Text);
			// the bands' upper limits: the base value times 0.1 %, then the limits 1 %, 5 %, 10 %, 20 % (the expected value a twelfth)
			Assert.Equal("1.000 10.000 50.000 100.000 200.000", string.Join(" ", chart.YAxis.ticklabels.OrderBy(t => t.Key).Select(t => t.Value)));
			Assert.Equal("83 833 4.167 8.333 16.667", string.Join(" ", chart.XAxis.ticklabels.OrderBy(t => t.Key).Select(t => t.Value)));
		}

		/// <summary>"Status-Quo" shows the market portfolio and the value matrix of the business fields, each with its legend of the fields.</summary>
		[Fact]
		public void StatusQuo_ShowsThePortfolioAndTheValueMatrix() => F.Run(GetType(), nameof(Portfolio_));
		static void Portfolio_()
		{
			NewDocument();
			P.Ui(() => Doc.Get(norlebex.GFAnalyse.GFExtension.SGF)._items.First().lang = "Feld A");
			P.Select(@"Geschäftsfelder\Status-Quo");
			var parts = P.Ui(() => PageStatements().OfType<Evdavik.Render.ChartRenderInfo>().Where(c => c is norlebex.GFAnalyse.RenderMarktportfolio || c is norlebex.GFAnalyse.RenderFVMatrix)
				.Select(c => c.chart.Legende.Table.TextString('|')).ToList());
			Assert.Equal(2, parts.Count);
			Assert.All(parts, legend => Assert.StartsWith("|Feld A", legend));
		}

		/// <summary>The stochastic multiplier's report ends with the static valuation: the value by the multiplier (here the actual year's sales),
		/// the purchase price the EBIT can finance (300 / (2 * 5 %) - net bank debt 200, a factor 2.8 of the value 1000) and the rating's default probability
		/// (the EBIT 300 over the capital employed 7,000, equity 6,700, pensions 100 and net bank debt 200, a return of 4.29 %, gives the financial rating
		/// 5.5 - 50 * 4.29 % = 3.36: the options' 0.0004258 * 3.36^3.693 = 3.7 %).</summary>
		[Fact]
		public void StochasticMultiplier_ShowsTheStaticValuation() => F.Run(GetType(), nameof(PEBewertung_));
		static void PEBewertung_()
		{
			Statement();
			P.Ui(() => { var m = new norlebex.UWert.UWDocument(Doc).UWParameter.Multiplikator; m.MUmsatz = 1; m.MGewinnNachSteuern = 0; m.ZDGMax = 2; Doc.IstJahresabschluesse().letzter()["Eigenkapital"] = 6700; });
			var text = ReportViewerPages.Page(@"Unternehmenswert\Bewertungsmodell stochastischer Multiplikator");
			Assert.Contains("PE-Bewertung Statisch (heute) Simulation (Zukunft) Bewertung 1.000,00 Finanzierung des Kaufpreises 2.800,00 Ausfallwahrscheinlichkeit (Rating) 3,7 %", text);
		}

		/// <summary>After a run the static valuation's simulation column shows the company value the run gives in t=0 (UWEndwert), beside the static value.</summary>
		[Fact]
		public void StochasticMultiplier_ShowsTheSimulatedValuation() => F.Run(GetType(), nameof(PEBewertungSimuliert_));
		static void PEBewertungSimuliert_()
		{
			ValuedDocument();
			P.Ui(() => { var e = new norlebex.UWert.UWDocument(Doc).UWParameter.Endwert; e.FaktorMin = e.FaktorPlan = e.FaktorMax = 5; });
			Assert.Null(SimulateCommand(200).Error);
			var value = P.Ui(() => new norlebex.UWert.UWEndwert(new norlebex.UWert.UWDocument(Doc), 0).Unternehmenswert());
			Assert.True(value > 0, value.ToString());
			var text = ReportViewerPages.Page(@"Unternehmenswert\Bewertungsmodell stochastischer Multiplikator");
			Assert.Matches(@"Simulation \(Zukunft\) Bewertung [-0-9.,]+ " + System.Text.RegularExpressions.Regex.Escape(value.ToString("N2")) + " Finanzierung des Kaufpreises", text);
		}

		/// <summary>The strategy cockpit lists the dimensions that need steering with their measures' costs against the actual year's sales;
		/// "Überwachungsstatus" the dimensions whose reading is overdue, "Maßnahmenüberwachung" every measure with its status.</summary>
		[Fact]
		public void StrategieCockpit_Steuerungsbedarf_Ueberwachung() => F.Run(GetType(), nameof(Steuerung_));
		static void Steuerung_()
		{
			Statement(); // sales 1000
			P.Ui(() =>
			{
				var k1 = Doc.Get<Strategieinventar>("NORLEBEX.SI").groups(Katalog.Strategien(null)).SelectMany(g => g.dimensionen).Single(d => d.nr == "K1");
				k1.soll = 5; k1.ist = 2; k1.bedeutung = 2; k1.strategischekennzahl = "NPS"; k1.zyklus = 90;
				k1.messwerte = new[] { new Messwert { DatumDt = System.DateTime.Now.AddDays(-100), WertSg = 3 } };
				k1.massnahmen.Add(new Massnahme { bezeichnung = "Schulung", Status = 2, Einfuehrungskosten = 100, Angefallenekosten = 40 });
			});
			// thresholds 0: the reading 3 is green (0), 2 * (3 + 0 + (2 + 1) * 0.5) = 9
			Assert.Matches("Kundenzufriedenheit erhöhen 9 NPS [0-9.]+ 3 in Einführung 1 100 10%", ReportViewerPages.Page("Strategie-Cockpit"));
			Assert.Matches("Kundenzufriedenheit erhöhen NPS [0-9.]+ Quartal 10", ReportViewerPages.Page("Überwachungsstatus"));
			Assert.Contains("Kundenzufriedenheit erhöhen: Schulung in Einführung 100 40", ReportViewerPages.Page("Maßnahmenüberwachung"));
		}
	}
}
