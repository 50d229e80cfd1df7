using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The restructuring simulation (frame SaniYear) that "Simulate" runs in the second configuration, and the restructuring pages that show its findings.</summary>
	[Collection("Program2")]
	public class SaniSimulationTests
	{
		readonly ProgramFixture2 F;
		public SaniSimulationTests(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;
		static Evdavik.Documents.IDocument Doc => NavBase.Program.CurrentDocument;

		[Fact]
		public void Simulate_RunsTheRestructuringFrame() => F.Run(typeof(SaniSimulationTests), nameof(Simulate_));
		static void Simulate_()
		{
			TreeWalkTests.DocumentWithData();
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() })
				{
					foreach (var k in new[] { "Material", "Personal", "Eigenkapital", "Liquiditaet" }) ja[k] = 1000;
					ja["BilanzsummeAktiv"] = 4000;
					ja["Umsatz"] = 5000;
					ja["nettobankverbindlichkeiten"] = 800;
				}
				var ki = Doc.Get(norlebex.KreditSpiegel.KS.Kredite);
				ki.kredite[0].nominal = 300; // the overdraft line's limit
				var loan = norlebex.KreditSpiegel.KSSetup.CreateTilgung(); loan.nominal = 500; loan.anfang = Doc.IstJahresabschluesse().letzter().enddate.AddDays(1);
				loan.Phasen[1].PeriodInMonths = 12; loan.Phasen[1].Zinssatz.Festzins = 0.05; loan.Phasen[1].TotalLength = new norlebex.Divers.DaySpan(5, 0, 0);
				ki.AddKredit(loan); loan.OnActivate();
			});
			// the restructuring parameters as the user enters them on their page
			P.Select("Sanierung Parameter");
			P.Ui(() =>
			{
				var boxes = ProgramHost.All(P.Program.CurrentNode.control()).OfType<TextBox>().ToDictionary(b => b.Name);
				boxes["EKZInvestor"].Text = "300"; boxes["ZuflussGesellschafter"].Text = "50"; boxes["AnteilAmUnternehmen"].Text = "40";
			});
			P.Select("Sanierung Plananpassung");
			P.Ui(() =>
			{
				var lines = ProgramHost.All(P.Program.CurrentNode.control()).OfType<norlebex.Sanierung.AnpassungLine>().ToList();
				foreach (var l in lines) Console.WriteLine("DBG LINE " + l.LabelControl.Text + " " + l.Minimum.Text + " " + l.Minimum.Enabled + " " + l.Minimum.Visible);
				var line = lines.First(l => l.LabelControl.Text.StartsWith("Material"));
				line.Maximum.Focus(); line.Maximum.Text = "30"; line.Normal.Focus(); Application.DoEvents();
				Console.WriteLine("DBG DREIECK " + string.Join(",", Doc.Get(Evdavik.Aggr.Basics.DREIECK).anpassungen.Select(a => a.member + "=" + a.minimum + "/" + a.normal + "/" + a.maximum)));
			});
			P.Select("Sanierung Bewertung");
			var sp = P.Ui(() => new norlebex.Sanierung.SaniDocument(Doc).sp);
			Console.WriteLine("DBG sp " + sp.EKZInvestor + " " + sp.ZuflussGesellschafter + " " + sp.AnteilAmUnternehmen);
			var file = HoldingCommandTests.SaveAs();
			P.Ui(() => ((norlebex.Holding.HoldingData)Doc["VC.Holding"]).affiliates.AddNew().Filename = file);
			var loops = Evdavik.Aggr.SimOptions.CurrentInstance.loops;
			Evdavik.Aggr.SimOptions.CurrentInstance.loops = 500;
			Evdavik.Aggr.RunSimulation run;
			try
			{
				Assert.Empty(P.Command("Simulate"));
				var sf = P.Ui(() => Application.OpenForms.OfType<Evdavik.Aggr.SimulationForm>().Last());
				Assert.True(sf.FinishedEvent.WaitOne(300000));
				run = sf.Run;
			}
			finally { Evdavik.Aggr.SimOptions.CurrentInstance.loops = loops; }
			Console.WriteLine("DBG frame " + run.GetType().GetField("m_frame", System.Reflection.BindingFlags.NonPublic|System.Reflection.BindingFlags.Instance)?.GetValue(run));
			Console.WriteLine("DBG " + run.Error);
			Assert.Null(run.Error);
			var f = run.Ergebnisse;
			foreach (var n in new[] { "EBIT", "Umsatz", "Material", "ErgebnisVorSteuer", "gezKapital", "UnternehmenswertOhneSanierung", "UnternehmenswertMitSanierung", "WertaenderungInvestor", "WertaenderungAlteigentuemer", "NBVMinderung", "eigenkapital", "nettobankverbindlichkeiten", "freecashflow" })
				for (int al = 0; al < f.MaxAlternatives; al++) for (int p = 0; p < f.MaxPeriods; p++) Console.WriteLine("DBG R " + n + " " + p + "/" + al + " = " + f.Result[n, p, al]?.mw);
			Console.WriteLine("DBG names " + P.Ui(() => { var l = Evdavik.Aggr.AlternativeNamingDefault.Instance(Doc); return l.GetType() + " " + l.NumberToName(0, default(Evdavik.Formatting.FormatGrading)) + " / " + l.NumberToName(1, default(Evdavik.Formatting.FormatGrading)); }));
			try { TreeWalkTests.Walk(); } catch (Exception x) { Console.WriteLine("DBG WALK " + x.Message); }
			foreach (var page in new[] { "Sanierung Bewertung", "Sanierung Kreditbewertung", "Sanierung Parameter", "Sanierung Plananpassung", "Bündelmanager (Sanierung)" })
			{
				var errs = P.Rec.Errors.Count;
				P.Select(page);
				var html = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "sani-page.html");
				P.Answer(ProgramHost.FileDialog(html), ProgramHost.Ok(new System.Collections.Generic.List<Form>()));
				var ee = P.Command("SaveAsHTML");
				Console.WriteLine("DBG PAGE " + page + " errors: " + string.Join(" | ", P.Rec.Errors.Skip(errs).Concat(ee)));
				if (System.IO.File.Exists(html)) Console.WriteLine("DBG " + System.Text.RegularExpressions.Regex.Replace(System.Text.RegularExpressions.Regex.Replace(System.IO.File.ReadAllText(html), "<[^>]*>", " "), "\\s+", " "));
				System.IO.File.Delete(html);
			}
		}
	}
}
