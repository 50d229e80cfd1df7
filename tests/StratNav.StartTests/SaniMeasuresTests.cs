using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The restructuring measures' uncertainty and quotes in the second configuration.</summary>
	[Collection("Program2")]
	public class SaniMeasuresTests
	{
		readonly ProgramFixture2 F;
		public SaniMeasuresTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		static void Plan()
		{
			P.Rec.Reply = ConsoleResult.No;
			P.Command("FileNew"); // the WPF result nodes are missing under Mono
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() })
				{ ja["Umsatz"] = 5500000; ja["Material"] = 2100000; ja["Personal"] = 1600000; ja["Sonstiges"] = 300000; }
			});
		}

		/// <summary>A triangle on the revenue ("Unsicherheit durch Maßnahmen") spreads the EBT with restructuring only; without it has none.</summary>
		[Fact]
		public void MeasuresTriangle_ActsOnTheRestructuringAlternativeOnly() => F.Run(GetType(), nameof(Triangle_));
		static void Triangle_()
		{
			Plan();
			P.Ui(() => { var kk = norlebex.KreditSpiegel.KSSetup.CreateDispo(); kk.nominal = 500000; Doc.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(kk); kk.OnActivate(); }); // a Kontokorrent line
			P.Select("Sanierung Plananpassung");
			P.Ui(() =>
			{
				var line = ProgramHost.All(P.Program.CurrentNode.control()).OfType<norlebex.Sanierung.AnpassungLine>().First(l => l.LabelControl.Text.StartsWith("Umsatz"));
				foreach (var (box, text, next) in new[] { (line.Minimum, "-20", line.Normal), (line.Normal, "-10", line.Maximum), (line.Maximum, "5", line.Minimum) }) { box.Focus(); box.Text = text; next.Focus(); Application.DoEvents(); }
			});
			var run = StratNavCommandTests.SimulateCommand(400);
			Assert.Null(run.Error);
			var f = run.Ergebnisse;
			Assert.Equal(0, f.Result["ErgebnisVorSteuer", 0, 0].mabw, 6); // ohne Sanierung
			Assert.True(f.Result["ErgebnisVorSteuer", 0, 1].mabw > 100000); // mit Sanierung
		}

		/// <summary>A measure with revenue quote 1.05: "Sanierung Plananpassung" shows the revenue 5,775,000 as its expected value.</summary>
		[Fact]
		public void MeasureRevenueQuote_RaisesTheRevenue() => F.Run(GetType(), nameof(Quote_));
		static void Quote_()
		{
			Plan();
			P.Ui(() => Doc.Get(norlebex.Massnahmen.MN.MASSNAHMEN).Massnahmen = new[] { new norlebex.Massnahmen.Massnahme { umsatzquote = 1.05 } });
			P.Select("Sanierung Plananpassung");
			var cur = P.Ui(() => Doc.Get(Evdavik.Aggr.Allg.CURRENCYChangable));
			var line = P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<norlebex.Sanierung.AnpassungLine>().First(l => l.LabelControl.Text.StartsWith("Umsatz")));
			Assert.Equal(cur.format(5775000), P.Ui(() => line.Controls["Erwartungswert"].Text));
		}

		/// <summary>A plan year's DuPont shows the plan with the measures (they apply where the restructuring extension registers its
		/// adjustments' expected value): the measures' quota 0.9 saves 210,000 material, the gain less 30 % tax (147,000) repays bank debt at 5 %, 7,350
		/// less interest ("Sanierung Planung"): the pre-tax result 1,717,350, EBIT 1,717,350 − 7,350 = 1,710,000 and its margin 1,710,000 / 5,500,000.</summary>
		[Fact]
		public void DuPont_APlanYearWithTheMeasures() => F.Run(GetType(), nameof(DuPontPlan_));
		static void DuPontPlan_()
		{
			Plan();
			P.Ui(() => Doc.Get(norlebex.Massnahmen.MN.MASSNAHMEN).Standard.materialkostenquote = 0.9);
			var text = ReportViewerPages.Page("Planjahre\\" + P.Ui(() => Doc.PlanJahresabschluesse().letzter().jahrgang) + "\\DuPont");
			Assert.Contains("EBIT-Marge 31,1% EBIT 1.710.000,00 €", text);
		}
	}
}
