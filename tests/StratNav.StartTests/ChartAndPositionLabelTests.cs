using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>"Zufallszahlen Vorgabe" (first configuration): the Position list offers labelled positions by their texts.</summary>
	[Collection("Program")]
	public class PositionLabelTests
	{
		readonly ProgramFixture F;
		public PositionLabelTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>Each entry has a label (none reads as the type name); IZ1 by its string-table text, IZ3 (no text) not at all.</summary>
		[Fact]
		public void Dispenser_PositionListShowsLabels() => F.Run(typeof(PositionLabelTests), nameof(Dispenser_));
		static void Dispenser_()
		{
			P.Rec.Reply = ConsoleResult.No;
			Assert.Empty(P.Command("FileNew"));
			P.Select("Zufallszahlen Vorgabe");
			var box = P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<ComboBox>().Single(c => c.Name == "BoxPosition"));
			var items = P.Ui(() => box.Items.Cast<object>().Select(box.GetItemText).ToList());
			Assert.DoesNotContain(items, t => t.Contains("SupportedResult"));
			Assert.Contains("Interner Zins nicht definiert (kein Vorzeichenwechsel)", items);
			Assert.DoesNotContain("IZ3", items);
		}
	}

	/// <summary>"Zinsergebnis" (sixth configuration): each distribution chart carries its heading, the rates under its bars and its
	/// marker lines.</summary>
	[Collection("Program6")]
	public class ZinsChartTests
	{
		readonly ProgramFixture6 F;
		public ZinsChartTests(ProgramFixture6 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>The park of <see cref="WindSimulationTests"/> (fixed factors: each rate one value) simulated: a chart's bar is labelled with the rate
		/// and the mean's line stands on it.</summary>
		[Fact]
		public void Simulate_TheRateChartsAreTitledAndMarked() => F.Run(typeof(ZinsChartTests), nameof(Charts_));
		static void Charts_()
		{
			typeof(WindSimulationTests).GetMethod("Simulate_", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic).Invoke(null, null);
			P.Select("Zinsergebnis");
			var charts = P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Evdavik.Render.RenderControl>().Select(c => c.RenderInfo)
				.OfType<Evdavik.Aggr.Charts.RenderVerteilung>().Select(r => (r.chart.titel.Text, string.Join(" ", r.chart.XAxis.ticklabels.Select(t => t.Key + ":" + t.Value)), MeanDrawn(r))).ToList());
			Assert.Equal(new[] { ("Interner Zins", "0,5:12,7%", true), ("Baldwin-Zins", "0,5:9,0%", true) }, charts); // one bar (fixed factors), the mean on it
		}

		/// <summary>A second scenario of the same weight whose cluster has three turbines without costs (internal rate 59.5 %): the rates form two bars, the mean's line
		/// stands between them.</summary>
		[Fact]
		public void Simulate_TwoScenarios_TheMeanLiesBetweenTheBars() => F.Run(typeof(ZinsChartTests), nameof(TwoScenarios_));
		static void TwoScenarios_()
		{
			typeof(WindSimulationTests).GetMethod("Simulate_", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic).Invoke(null, null);
			P.Ui(() =>
			{
				var park = (norlebex.Wind.Windpark)NavBase.Program.CurrentDocument["NORLEBEX.Wind"];
				park.Szenarien.Add(new norlebex.Wind.Szenario { wkt = 1, name = "Szenario 2", InvSpread = park.Szenarien[0].InvSpread,
					cluster = { new norlebex.Wind.Cluster { name = "Cluster 1", Inbetriebnahme = park.StartPoint, Betriebsdauer = 20, NumberOfDevices = 3 } } });
			});
			P.Select("Szenario 2");
			Assert.Null(StratNavCommandTests.SimulateCommand(400).Error);
			P.Select("Zinsergebnis");
			var rate = P.Ui(() => ProgramHost.All(P.Program.CurrentNode.control()).OfType<Evdavik.Render.RenderControl>().Select(c => c.RenderInfo)
				.OfType<Evdavik.Aggr.Charts.RenderVerteilung>().First());
			Assert.Equal(2, P.Ui(() => rate.chart[0].points.Length));
			Assert.True(P.Ui(() => MeanDrawn(rate)));
		}

		/// <summary>The chart drawn shows the mean's line (yellow) across the middle of its plot.</summary>
		static bool MeanDrawn(Evdavik.Render.ChartRenderInfo r)
		{
			using (var bmp = new System.Drawing.Bitmap((int)r.size.Width + 1, (int)r.size.Height + 1))
			{
				using (var g = System.Drawing.Graphics.FromImage(bmp)) r.Draw(g, 0, true);
				var y = (int)(r.InnerPadding.Top + r.chart.chartrect.Top + r.chart.chartrect.Height / 2);
				return Enumerable.Range(0, bmp.Width).Any(x => bmp.GetPixel(x, y).ToArgb() == System.Drawing.Color.Yellow.ToArgb());
			}
		}
	}
}
