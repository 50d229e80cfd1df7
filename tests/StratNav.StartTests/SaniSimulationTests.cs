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
				}
			});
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
