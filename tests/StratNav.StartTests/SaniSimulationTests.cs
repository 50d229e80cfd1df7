using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>"Simulate" in the second configuration runs the restructuring frame (SaniYear); the restructuring pages show its findings.</summary>
	[Collection("Program2")]
	public class SaniSimulationTests
	{
		readonly ProgramFixture2 F;
		public SaniSimulationTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		[Fact]
		public void Simulate_RunsTheRestructuringFrame_ItsPagesShowTheFindings() => F.Run(typeof(SaniSimulationTests), nameof(Simulate_));
		static void Simulate_()
		{
			TreeWalkTests.DocumentWithData(); // with an overdraft line
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() })
				{
					foreach (var k in new[] { "Material", "Personal", "Eigenkapital", "Liquiditaet" }) ja[k] = 1000;
					ja["Umsatz"] = 5000; ja["nettobankverbindlichkeiten"] = 800;
				}
				var ki = Doc.Get(norlebex.KreditSpiegel.KS.Kredite);
				ki.kredite[0].nominal = 300; // the overdraft's limit; a loan of 500
				var loan = norlebex.KreditSpiegel.KSSetup.CreateTilgung(); loan.nominal = 500; loan.anfang = Doc.IstJahresabschluesse().letzter().enddate.AddDays(1);
				loan.Phasen[1].PeriodInMonths = 12; loan.Phasen[1].Zinssatz.Festzins = 0.05; loan.Phasen[1].TotalLength = new norlebex.Divers.DaySpan(5, 0, 0);
				ki.AddKredit(loan); loan.OnActivate();
			});
			// a subsidiary: the holding names the alternatives after it and "Konzern"
			var file = HoldingCommandTests.SaveAs();
			P.Ui(() => ((norlebex.Holding.HoldingData)Doc["VC.Holding"]).affiliates.AddNew().Filename = file);
			// the restructuring parameters and a plan adjustment (sales down to -30 %) as the user enters them
			P.Select("Sanierung Parameter");
			P.Ui(() =>
			{
				var boxes = ProgramHost.All(P.Program.CurrentNode.control()).OfType<TextBox>().ToDictionary(b => b.Name);
				foreach (var (box, text) in new[] { ("EKZInvestor", "300"), ("ZuflussGesellschafter", "50"), ("AnteilAmUnternehmen", "40") })
				{
					boxes[box].Focus(); boxes[box].Text = text; boxes["Beratung"].Focus(); Application.DoEvents(); // the focus leaves the box
				}
			});
			P.Select("Sanierung Plananpassung");
			P.Ui(() =>
			{
				var line = ProgramHost.All(P.Program.CurrentNode.control()).OfType<norlebex.Sanierung.AnpassungLine>().First(l => l.LabelControl.Text.StartsWith("Umsatz"));
				line.Minimum.Focus(); line.Minimum.Text = "-30"; line.Normal.Focus(); Application.DoEvents();
			});
			var loops = Evdavik.Aggr.SimOptions.CurrentInstance.loops;
			Evdavik.Aggr.SimOptions.CurrentInstance.loops = 1000;
			Evdavik.Sim.Findings f;
			try
			{
				Assert.Empty(P.Command("Simulate"));
				var sf = P.Ui(() => Application.OpenForms.OfType<Evdavik.Aggr.SimulationForm>().Last());
				Assert.True(sf.FinishedEvent.WaitOne(300000));
				Assert.Null(sf.Run.Error);
				f = sf.Run.Ergebnisse;
			}
			finally { Evdavik.Aggr.SimOptions.CurrentInstance.loops = loops; }
			// without / with restructuring; the sales 5000 fall by (-30 % + 0 + 0) / 3 on average: EBIT 4500 - 2000
			Assert.Equal(2, f.MaxAlternatives);
			Assert.InRange(f.Result["EBIT", 0, 1].mw, 2440, 2560);
			// the company value with restructuring carries the investor's 300 less the 50 to the shareholders (no waivers)
			// and the sales drop, which acts on that alternative only; the investor's change in value: 40 % of it less 300
			double ohne = f.Result["UnternehmenswertOhneSanierung", 0, 0].mw, mit = f.Result["UnternehmenswertMitSanierung", 0, 0].mw;
			Assert.True(mit - ohne < 250);
			var investor = f.Result["WertaenderungInvestor", 0, 0].mw;
			Assert.Equal(0.4 * mit - 300, investor, 6);
			// the pages: the investor's row (mean return = change / 300) and the valuation of both credits
			var cur = P.Ui(() => Doc.Get(Evdavik.Aggr.Allg.CURRENCYChangable));
			var bewertung = PageText("Sanierung Bewertung");
			Assert.Contains(cur.format(investor), bewertung);
			Assert.Contains(string.Format(new System.Globalization.CultureInfo("de-DE"), "{0:0.0%}", investor / 300), bewertung);
			var kredite = PageText("Sanierung Kreditbewertung");
			Assert.Contains("Kontokorrent", kredite);
			Assert.Contains("Tilgung", kredite);
		}

		/// <summary>The page as SaveAsHTML writes it, without its tags.</summary>
		static string PageText(string page)
		{
			P.Select(page);
			var html = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "sani-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".html");
			P.Answer(ProgramHost.FileDialog(html), ProgramHost.Ok(new System.Collections.Generic.List<Form>()));
			Assert.Empty(P.Command("SaveAsHTML"));
			return System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Replace(System.IO.File.ReadAllText(html), "<[^>]*>", " "));
		}
	}
}
