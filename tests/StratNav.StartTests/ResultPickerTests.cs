using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The result pickers of "Korrelationen" and "3D-Histogramm" after the wind park's run (sixth configuration).</summary>
	[Collection("Program6")]
	public class ResultPickerTests
	{
		readonly ProgramFixture6 F;
		public ResultPickerTests(ProgramFixture6 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>The picker of a page after the run: its top-level nodes (all positions are top-level here).</summary>
		static TreeNode[] Picker(string page)
		{
			typeof(WindSimulationTests).GetMethod("Simulate_", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, null);
			P.Select(page);
			return P.Ui(() =>
			{
				var picker = P.Program.CurrentNode.control().GetType().GetField("m_tree1", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(P.Program.CurrentNode.control());
				return ((TreeView)picker.GetType().GetProperty("TreeView").GetValue(picker)).Nodes.Cast<TreeNode>().ToArray();
			});
		}

		/// <summary>"Korrelationen" lists "(keine)", then the run's positions once each (each has a result), by their labels.</summary>
		[Fact]
		public void Simulate_TheCorrelationPickerListsTheRunsPositionsOnce() => F.Run(typeof(ResultPickerTests), nameof(Correlation_));
		static void Correlation_()
		{
			var nodes = Picker("Korrelationen");
			var f = P.Ui(() => NavBase.Program.CurrentDocument.Get(Evdavik.Aggr.SimResult.Findings));
			Assert.Equal("(keine)", nodes[0].Text);
			var names = nodes.Skip(1).Select(n => n.Name).ToList();
			Assert.Equal(names.Distinct().Count(), names.Count);
			Assert.All(names, n => Assert.NotNull(f.Result[n, 0, 0]));
			Assert.Contains(nodes, n => n.Name == "DCFYear" && n.Text == "DCF des Jahres");
		}

		/// <summary>"3D-Histogramm" offers the results listed with a histogram (options "Ergebnisse"): the DCF of each year among them.</summary>
		[Fact]
		public void Simulate_The3DHistogramOffersTheDCFPerYear() => F.Run(typeof(ResultPickerTests), nameof(Histogram_));
		static void Histogram_() =>
			Assert.Equal(new[] { "(keine)", "Ergebnis vor Steuern", "DCF des Jahres" }, Picker("3D-Histogramm").Select(n => n.Text));
	}
}
