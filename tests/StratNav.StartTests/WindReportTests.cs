using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Evdavik;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The pages that show the wind park's run (sixth configuration): the report "Zinsergebnis" and the first configuration's result pages.</summary>
	[Collection("Program6")]
	public class WindReportTests
	{
		readonly ProgramFixture6 F;
		public WindReportTests(ProgramFixture6 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>The park of <see cref="WindSimulationTests"/> (one scenario, fixed factors: internal rate 12.656 %), simulated; its findings.</summary>
		static Evdavik.Sim.Findings Run()
		{
			typeof(WindSimulationTests).GetMethod("Simulate_", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, null);
			return P.Ui(() => NavBase.Program.CurrentDocument.Get(Evdavik.Aggr.SimResult.Findings));
		}

		static System.Collections.Generic.IEnumerable<TreeNode> Nodes(TreeNodeCollection c) => c.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(Nodes(n.Nodes)));
		static string Page(string node) => Regex.Replace(System.Net.WebUtility.HtmlDecode(StratNavCommandTests.PageText(node)), @"\s+", " ");

		/// <summary>"Zinsergebnis" shows the quantiles at the levels the run computes (the options' 95 % and 99 %; one scenario, fixed
		/// factors: each the mean), its rows labelled, on the screen as in its HTML.</summary>
		[Fact]
		public void Simulate_TheReportShowsTheQuantilesTheRunComputes() => F.Run(typeof(WindReportTests), nameof(Report_));
		static void Report_()
		{
			Run();
			var page = Page("Zinsergebnis");
			Assert.Contains("Erwartungswert 95%-Quantil 99%-Quantil", page);
			Assert.Contains("Interner Zins 12,7% 12,7% 12,7%", page);
			Assert.Contains("Barwert 17.896 17.896 17.896", page);
			Assert.Contains("Baldwin-Zins 9,0% 9,0% 9,0%", page);
			Assert.True(P.Ui(() => ((Evdavik.Nodes.PrintableRenderedNode)P.Program.CurrentNode).GetTables().Single().size.Height) > 0); // drawn on the page too
		}

		/// <summary>The results the report charts (internal rate, Baldwin rate) and the present value carry their histograms, which the
		/// report's two charts draw.</summary>
		[Fact]
		public void Simulate_TheChartedResultsCarryHistograms() => F.Run(typeof(WindReportTests), nameof(Histograms_));
		static void Histograms_()
		{
			var f = Run();
			foreach (var name in new[] { "InternerZins", "Barwert", "BaldwinZins" }) Assert.NotNull(f.Result[name, 0, 0].Histogram);
			P.Ui(() =>
			{
				var doc = NavBase.Program.CurrentDocument;
				var report = Evdavik.Render.Paragraphs.GetItem("ZinsErgebnisWind").CreateParagraph(new Evdavik.Render.ParagraphCreationArguments(false, doc));
				new Evdavik.Render.Report(report).SetDocument(doc);
				report.SetData();
				foreach (var chart in report.Statements().OfType<Evdavik.Aggr.Charts.RenderVerteilung>().Select(c => c.chart))
					Assert.True(chart[0].Length > 0 && chart.YAxis.maxvalue > 0); // its bars on a scaled axis
			});
		}

		/// <summary>After a run "Zinsergebnis" shows the conditions IZ1/IZ2 (internal rate undefined / not unique: never here), and the
		/// first configuration's result pages, now in the tree, offer the DCF of each year (DCFEffect: the second year's 160,000
		/// discounted at 10 %) on "Korrelationen".</summary>
		[Fact]
		public void Simulate_TheConditionsAndTheDCFPerYearAreShown() => F.Run(typeof(WindReportTests), nameof(Shown_));
		static void Shown_()
		{
			var f = Run();
			var page = Page("Zinsergebnis");
			Assert.Contains("Interner Zins nicht definiert (kein Vorzeichenwechsel) 0%", page);
			Assert.Contains("Interner Zins nicht eindeutig (mehrere Vorzeichenwechsel) 0%", page);
			Assert.Equal(160000 / 1.1 / 1.1, f.Result["DCFYear", 1, 0].mw, 2);
			P.Select("3D-Histogramm");
			P.Select("Korrelationen");
			var picker = P.Ui(() => P.Program.CurrentNode.control().GetType().GetField("m_tree1", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(P.Program.CurrentNode.control()));
			var tree = (TreeView)picker.GetType().GetProperty("TreeView").GetValue(picker);
			Assert.Contains("DCFYear", P.Ui(() => Nodes(tree.Nodes).Select(n => n.Name).ToList()));
		}

		/// <summary>A new document's park (a cluster without turbines) is refused by the frame: the message names the frame's cause.</summary>
		[Fact]
		public void Simulate_ARefusedRunNamesItsCause() => F.Run(typeof(WindReportTests), nameof(Refused_));
		static void Refused_()
		{
			TreeWalkTests.DocumentWithData();
			var lines = P.Rec.Lines.Count;
			Assert.NotNull(StratNavCommandTests.SimulateCommand().Error);
			Assert.Contains("keine nichtleeren Cluster definiert", P.Rec.Lines.Skip(lines));
		}
	}
}
