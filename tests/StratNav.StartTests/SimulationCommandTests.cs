using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The simulation of the current document started from the main window (command "Simulate"), the pages that show its findings, and the other ways a run is started.</summary>
	public partial class StratNavCommandTests
	{
		/// <summary>A new document with statements (pre-tax result 3500 in the plan year) and two quantified risks: 1000 fixed at p=1 and a triangle 1000/2000/6000 at p=0.5.</summary>
		static void DocumentWithTwoRisks(bool overdraft)
		{
			NewDocument();
			P.Ui(() =>
			{
				foreach (var ja in new[] { Doc.IstJahresabschluesse().letzter(), Doc.PlanJahresabschluesse().letzter() })
				{
					foreach (var k in new[] { "Material", "Personal", "Eigenkapital", "Liquiditaet" }) ja[k] = 1000;
					ja["Umsatz"] = 5000;
				}
				Doc.PlanJahresabschluesse().letzter()["Umsatz"] = 5500; // 10 % growth in the plan year
			});
			Assert.Empty(P.Command("FileGenerateRisk"));
			P.Ui(() =>
			{
				var risks = Doc.Risikoinventar().Risiken;
				foreach (var r in risks) r.ResetSchaeden();
				var s = risks[0].schaeden[0]; s.haeufigkeit = 1; s.Damage.FixedValue = 1000;
				var t = risks[1].schaeden[0]; t.haeufigkeit = 0.5; t.Damage.Picked = "dreieck";
				var d = (Evdavik.Distribution.IllustrateDreieck)t.Damage.PickedIllustration; d.Min = 1000; d.Mod = 2000; d.Max = 6000;
				if (overdraft) { var kr = norlebex.KreditSpiegel.KSSetup.CreateDispo(); Doc.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(kr); kr.OnActivate(); }
			});
		}

		/// <summary>Runs the command "Simulate" (the shipped configuration's frame is the valuation, UWert); returns the run once its progress form has closed.</summary>
		internal static Evdavik.Aggr.RunSimulation SimulateCommand(int runs = 4000)
		{
			var loops = Evdavik.Aggr.SimOptions.CurrentInstance.loops;
			Evdavik.Aggr.SimOptions.CurrentInstance.loops = runs;
			try
			{
				Assert.Empty(P.Command("Simulate"));
				var sf = P.Ui(() => Application.OpenForms.OfType<Evdavik.Aggr.SimulationForm>().Last()); // the progress form
				Assert.True(sf.FinishedEvent.WaitOne(300000));
				for (int i = 0; i < 100 && P.Ui(() => sf.Visible); i++) System.Threading.Thread.Sleep(100);
				Assert.False(P.Ui(() => sf.Visible));
				return sf.Run;
			}
			finally { Evdavik.Aggr.SimOptions.CurrentInstance.loops = loops; }
		}

		/// <summary>The page as SaveAsHTML writes it, without its tags.</summary>
		internal static string PageText(string page)
		{
			P.Select(page);
			var html = Path.Combine(NewDir(), "page.html");
			P.Answer(ProgramHost.FileDialog(html), ProgramHost.Ok(new List<Form>()));
			Assert.Empty(P.Command("SaveAsHTML"));
			return System.Text.RegularExpressions.Regex.Replace(File.ReadAllText(html), "<[^>]*>", " ");
		}

		/// <summary>The statements of the current page's report, with the document's data.</summary>
		static IEnumerable<object> PageStatements()
		{
			var node = P.Program.CurrentNode;
			var report = node.GetTreeReport(new Evdavik.Render.ParagraphCreationArguments(true, node.Document));
			report.SetDocument(node.Document);
			report.SetData();
			return report.Statements();
		}

		/// <summary>A loan (not an overdraft): the credit actions write its interest and the bank liabilities into the simulated year.</summary>
		[Fact]
		public void Simulate_ADocumentWithALoan() => F.Run(typeof(StratNavCommandTests), nameof(SimulateLoan_));
		static void SimulateLoan_()
		{
			DocumentWithTwoRisks(true);
			P.Ui(() => { var loan = norlebex.KreditSpiegel.KSSetup.CreateTilgung(); loan.nominal = 500; loan.anfang = Doc.IstJahresabschluesse().letzter().enddate.AddDays(1); Doc.Get(norlebex.KreditSpiegel.KS.Kredite).AddKredit(loan); loan.OnActivate(); });
			Assert.Null(SimulateCommand().Error);
		}

		[Fact]
		public void Simulate_TheResultPagesShowTheFindings() => F.Run(typeof(StratNavCommandTests), nameof(Simulate_));
		static void Simulate_()
		{
			DocumentWithTwoRisks(true);
			var run = SimulateCommand();
			Assert.Null(run.Error);
			// the findings are in the document: the mean pre-tax result of the plan year is 3500 - 1000 - 0.5 * 3000
			var findings = P.Ui(() => Doc.Get(Evdavik.Aggr.SimResult.Findings));
			Assert.Same(run.Ergebnisse, findings);
			Assert.InRange(findings.Result["ErgebnisVorSteuer", 0, 0].mw, 900, 1100);
			// the risk inventory: the expected losses of the two risks
			var inventory = PageText("Risikoinventar");
			Assert.Contains("1.000,00", inventory); // in the configuration's culture (de-DE)
			Assert.Matches("1\\.(49|50)[0-9],[0-9]{2}", inventory);
			PageText("Risiko-Rendite-Profil");
			// its point: x = the WACC, here the cost of equity (no interest-bearing debt: (EKW k + 0) / (EKW + 0)), y = ROCE at the level 95 %:
			// the pre-tax result over the adjusted total (equity 1000), in the half of the loops without the triangle risk (3500 - 1000) / 1000
			var point = P.Ui(() => PageStatements().OfType<norlebex.UWert.Forms.RenderRRProfil>().Single().chart[0].points[0]);
			Assert.Equal(new norlebex.UWert.UWDocument(Doc).UWParameter.eigenkapitalkosten, point.xvalue, 6);
			Assert.Equal(2.5, point.yvalue, 6);
			PageText("Grafiken mit Streuung");
			// its growth chart: the actual year at 0, then the plan year's growth
			var growth = P.Ui(() => PageStatements().OfType<norlebex.UWert.Forms.RenderLineChartWachstum>().Single().chart[0].points.Select(p => p.yvalue).ToArray());
			Assert.Equal(0, growth[0]);
			Assert.Equal(0.1, growth[1], 6);
			// the correlation page picks two simulated results: its buttons show their labels (a key is translated to another text)
			P.Select("Korrelationen");
			var picked = P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Telerik.WinControls.UI.RadDropDownButton>().Select(b => b.Text).ToList());
			Assert.Equal(2, picked.Count(t => t != "(keine)" && t == P.Ui(() => Central.Instance.Translator()[t])));
		}

		/// <summary>"Risiko-Rendite-Profil" left open while the program simulates again shows the new run: the risk's fixed loss
		/// raised from 1000 to 2000 lowers the ROCE at 95 % from (3500 - 1000) / 1000 to (3500 - 2000) / 1000.</summary>
		[Fact]
		public void Simulate_AnOpenResultPageShowsTheNewRun() => F.Run(typeof(StratNavCommandTests), nameof(OpenPage_));
		static void OpenPage_()
		{
			DocumentWithTwoRisks(true);
			SimulateCommand(400);
			P.Select("Risiko-Rendite-Profil");
			double Roce() => P.Ui(() => ((Evdavik.Nodes.PrintableRenderedNode)P.Program.CurrentNode).Form.Report.Statements().OfType<norlebex.UWert.Forms.RenderRRProfil>().Single().chart[0].points[0].yvalue);
			Assert.Equal(2.5, Roce(), 6);
			P.Ui(() => Doc.Risikoinventar().Risiken[0].schaeden[0].Damage.FixedValue = 2000);
			Assert.Null(SimulateCommand(400).Error);
			Assert.Equal(1.5, Roce(), 6);
		}

		[Fact]
		public void Simulate_AFailingRunReportsItsError() => F.Run(typeof(StratNavCommandTests), nameof(SimulateFails_));
		static void SimulateFails_()
		{
			DocumentWithTwoRisks(false); // the valuation needs an overdraft line
			var lines = P.Rec.Lines.Count;
			var run = SimulateCommand();
			Assert.NotNull(run.Error);
			Assert.Contains(run.Error.Message, P.Rec.Lines.Skip(lines));
		}

		[Fact]
		public void Korrelationen_OpensWithDravonixLoaded() => F.Run(typeof(StratNavCommandTests), nameof(Korrelationen_));
		static void Korrelationen_()
		{
			NewDocument();
			var errors = P.Rec.Errors.Count;
			P.Select("Korrelationen");
			Assert.Empty(P.Rec.Errors.Skip(errors));
		}

		[Fact]
		public void BatchImportExcel_OnANewDocumentReportsTheFailedRun() => F.Run(typeof(StratNavCommandTests), nameof(BatchFails_));
		static void BatchFails_()
		{
			var xlsx = Path.Combine(NewDir(), "batch.xlsx");
			var cfg = (teldarel.MJPlanung.JAConfigN)_AggrServicesExtension.JAConfig(Central.Instance.Catalog());
			var lines = cfg.Reports["GuV"].lines.Concat(cfg.Reports["Bilanz"].lines).ToArray();
			using (var wb = new ClosedXML.Excel.XLWorkbook())
			{
				var ws = wb.AddWorksheet("Batch");
				ws.Cell(1, 1).Value = "Name"; ws.Cell(1, 2).Value = "Stichtag";
				ws.Cell(2, 1).Value = "Alpha"; ws.Cell(2, 2).Value = new DateTime(2024, 12, 31).ToOADate();
				for (int i = 0; i < lines.Length + 2; i++) ws.Cell(2, 3 + i).Value = 100 * (lines.Length - i + 2);
				wb.SaveAs(xlsx);
			}
			NewDocument(); // no overdraft line: the valuation run fails at once
			P.Answer(ProgramHost.FileDialog(xlsx), f =>
			{
				if (!(f is Evdavik.ExcImport.SelectExcelTable t)) return false;
				t.Range.Text = "A1:" + (char)('A' + lines.Length + 2) + "2";
				var tree = ProgramHost.All(f).OfType<TreeView>().First();
				tree.SelectedNode = tree.Nodes[0].Nodes[0];
				return ProgramHost.Press(f, "OK");
			});
			var errors = P.Command("BatchImportExcel", 300);
			Assert.Contains("Alpha", Assert.Single(errors).Message);
			Assert.Empty(P.Command("FileNew")); // the program goes on
		}

		/// <summary>The channel the program opens for the remote control (-r&lt;port&gt;), here named after the test process.</summary>
		static string RemotePort => "RIKO" + System.Diagnostics.Process.GetCurrentProcess().Id;

		/// <summary>Remote "simulate" (057's client calls RemoteListener.Simulate over the IPC channel): the client runs in the test's domain, the program in its own.</summary>
		[Fact]
		public void RemoteSimulate_ReturnsTheFindings()
		{
			F.Run(typeof(StratNavCommandTests), nameof(Remote_));
			var listener = (RemoteControl.RemoteListener)Activator.GetObject(typeof(RemoteControl.RemoteListener), "ipc://" + RemotePort + "/" + RemotePort + "RemoteListener.rem");
			var result = listener.Simulate();
			F.Run(typeof(StratNavCommandTests), nameof(RemoteDone_));
			Assert.StartsWith("OK", result.Message);
			Assert.InRange(result.Findings.Result["ErgebnisVorSteuer", 0, 0].mw, 750, 1250); // 3500 - 1000 - 0.5 * 3000, three standard errors of 400 loops (sd 1,683 / 20)
		}
		static int s_loops;
		static void RemoteDone_() => Evdavik.Aggr.SimOptions.CurrentInstance.loops = s_loops;
		static void Remote_()
		{
			DocumentWithTwoRisks(true);
			s_loops = Evdavik.Aggr.SimOptions.CurrentInstance.loops;
			Evdavik.Aggr.SimOptions.CurrentInstance.loops = 400; // the listener waits two minutes for the run
			P.Ui(() => { RemoteControl.RemoteServer.Initialize(RemotePort); RemoteControl.RemoteListener.Setup(P.Window, f => { }); });
		}
	}
}
