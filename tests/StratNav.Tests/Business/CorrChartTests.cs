/*
 * Tests the cross-correlation data built from two simulated result vectors, the histogram series
 * over periods, and the drawing of a correlation surface into a bitmap. Simulated builds a
 * Findings with one period and one alternative. It is handed to Correlation3DDataService, which is
 * given the two position names before CreateData is called. The histogram tests fill Findings by
 * hand with one histogram per period and read it through Histogram3DDataService. The drawing test
 * reuses the correlation counts, divided by the number of runs, as heights on a gridsteps by
 * gridsteps surface.
 */
using System.Drawing;
using System.Linq;
using CorrChart;
using Evdavik.DropZone.Results;
using Evdavik.Sim;
using Plot3D;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>012 CorrChart: the cross-correlation of two simulated results and its 3D drawing.</summary>
	public class CorrChartTests
	{
		/// <summary>
		/// The number of runs comes from the first tuple, so every vector is expected to have its
		/// length. Calling this with no tuple fails on results[0].
		/// </summary>
		static Findings Simulated(params (string name, double[] values)[] results)
		{
			var f = new Findings { MaxPeriods = 1, MaxAlternatives = 1, loops = results[0].values.Length };
			foreach (var (name, values) in results)
				f.Result.Add(new ResultName(name, 0, 0), new Result(new ResultName(name, 0, 0)) { SimulatedVector = new SimulatedVector(values) });
			return f;
		}

		/// <summary>
		/// Umsatz rises by 1 per run, from 100 to 299, so no two runs share a value. Ergebnis
		/// repeats 10..109 twice. For example, run 150 gives Umsatz 250 and Ergebnis 60.
		/// </summary>
		static readonly double[] Umsatz = Enumerable.Range(0, 200).Select(i => 100.0 + i).ToArray();
		static readonly double[] Ergebnis = Enumerable.Range(0, 200).Select(i => 10.0 + (i % 100)).ToArray();

		[Fact]
		public void CrossCorrelationCountsTheRunsPerPairOfValueClasses()
		{
			var service = new Correlation3DDataService(Simulated(("Umsatz", Umsatz), ("Ergebnis", Ergebnis))) { Position1 = "Umsatz", Position2 = "Ergebnis" };
			var data = service.CreateData();
			// Loops is the 200 runs, and the counts of all cells add up to 200, so each run lands
			// in exactly one cell.
			Assert.Equal(200, data.Loops);
			Assert.Equal(200, data.Frequence.Cast<int>().Sum());
			// the first 100 runs lie on the diagonal of the lower half of Umsatz, the rest of the upper half
			Assert.Equal(2, data.Frequence[0, 0]);
			Assert.Equal(0, data.Frequence[0, 49]);
			// MaxValue is the largest count of any single cell.
			Assert.Equal(data.Frequence.Cast<int>().Max(), data.MaxValue);
			// Index 0 of the first scale is the smallest Umsatz value, 100.
			Assert.Equal(100.0, data.Scale1.IndexToValue(0), 6);
		}

		[Fact]
		public void MissingResultGivesNoData()
		{
			// Only Umsatz is simulated, so Position2 names no result and CreateData gives null
			// instead of throwing.
			var service = new Correlation3DDataService(Simulated(("Umsatz", Umsatz))) { Position1 = "Umsatz", Position2 = "Ergebnis" };
			Assert.Null(service.CreateData());
		}

		[Fact]
		public void HistogramOverPeriodsStacksTheClusterCountsOfEachPeriod()
		{
			// MaxPeriods is 3 but only periods 0 and 1 get a result below.
			var f = new Findings { MaxPeriods = 3, MaxAlternatives = 1, loops = 8 };
			for (int p = 0; p < 2; p++)
			{
				// Period p gets clusters at lower limits 10 and 20 with counts 5 + p and 3 - p, so
				// period 0 has 5 and 3 and period 1 has 6 and 2. Its mean is 14 + p.
				var h = new Evdavik.DropZone.histogram { Scale = new Evdavik.DropZone.HistogramScale(HistogramStyle.Linear, 1, 300, 0, 300),
					cluster = new[] { new Evdavik.DropZone.histogramcluster { lowerlimit = 10, absolute = 5 + p }, new Evdavik.DropZone.histogramcluster { lowerlimit = 20, absolute = 3 - p } } };
				f.Result.Add(new ResultName("Umsatz", p, 0), new Result(new ResultName("Umsatz", p, 0)) { Histogram2 = h, mw = 14 + p });
			}
			// The two levels 0.95 and 0.99 come back as four niveaus, mirrored to 0.01 and 0.05
			// below.
			var data = new HistChart.Histogram3DDataService(f) { Position = "Umsatz", Alternative = 0 }.CreateData(0.95, 0.99);
			// period 2 has no histogram: the series ends after two periods
			Assert.Equal(2, data.LengthY);
			// Frequence is indexed [bin, period]. The cluster at limit 10 fills bin 10, and in
			// period 1 the cluster at 20 holds 3 - 1 = 2.
			Assert.Equal(5, data.Frequence[10, 0]);
			Assert.Equal(2, data.Frequence[20, 1]);
			// The maximum 6 is period 1's cluster at limit 10, the largest of 5, 3, 6 and 2.
			Assert.Equal(6, data.MaxValue);
			Assert.Equal(new[] { 1 - 0.99, 1 - 0.95, 0.95, 0.99 }, data.Quantile.niveaus);
			Assert.Equal(new[] { 14.0, 15.0 }, data.Quantile.mw);
		}

		[Fact]
		public void HistogramOverPeriodsKeepsTheClusterBelowTheScaleInBinZero()
		{
			// loops = 7 matches the 4 + 3 runs of the two clusters below.
			var f = new Findings { MaxPeriods = 1, MaxAlternatives = 1, loops = 7 };
			var h = new Evdavik.DropZone.histogram { Scale = new Evdavik.DropZone.HistogramScale(HistogramStyle.Linear, 1, 300, 0, 300),
				cluster = new[] { new Evdavik.DropZone.histogramcluster { lowerlimit = -1, absolute = 4 }, new Evdavik.DropZone.histogramcluster { lowerlimit = 0, absolute = 3 } } };
			f.Result.Add(new ResultName("Umsatz", 0, 0), new Result(new ResultName("Umsatz", 0, 0)) { Histogram2 = h, mw = 1 });
			var data = new HistChart.Histogram3DDataService(f) { Position = "Umsatz", Alternative = 0 }.CreateData(0.95, 0.99);
			// the cluster one bin below the scale is folded into bin 0 beside bin 0's own count
			Assert.Equal(7, data.Frequence[0, 0]);
			// The total of 7 shows that folding the lower cluster neither loses nor doubles a
			// count.
			Assert.Equal(7, data.Frequence.Cast<int>().Sum());
		}

		[Fact]
		public void SurfaceIsDrawnInTheColoursOfItsHeights()
		{
			var data = new Correlation3DDataService(Simulated(("Umsatz", Umsatz), ("Ergebnis", Ergebnis))) { Position1 = "Umsatz", Position2 = "Ergebnis" }.CreateData();
			// x comes from Scale1, y from Scale2, and the height is the share of runs in that
			// cell, between 0 and 1.
			var points = new Graph3D.cPoint3D[CrossCorrelationData.gridsteps, CrossCorrelationData.gridsteps];
			for (int i = 0; i < CrossCorrelationData.gridsteps; i++)
				for (int j = 0; j < CrossCorrelationData.gridsteps; j++)
					points[i, j] = new Graph3D.cPoint3D(data.Scale1.IndexToValue(i), data.Scale2.IndexToValue(j), data.Frequence[i, j] / (double)data.Loops);
			using (var graph = new Graph3D { Size = new Size(400, 300) })
			{
				graph.ColorScheme = new ColorSchemeTools(ColorSchema.GetSchema(ColorSchema.eSchema.Rainbow2), 3);
				graph.PolygonLineColor = Color.Transparent;   // cells without outline, as in the 3D histogram
				graph.SetSurfacePoints(points, Graph3D.eNormalize.Separate, null);
				using (var bmp = graph.GetScreenshot())
				{
					// Each pixel of the 400 x 300 screenshot is read row by row: k gives x = k %
					// 400 and y = k / 400.
					var colours = Enumerable.Range(0, 400 * 300).Select(k => bmp.GetPixel(k % 400, k / 400).ToArgb()).Distinct().ToList();
					Assert.Contains(Color.Blue.ToArgb(), colours);   // the floor (height 0) in the first colour of the scheme
					// More than ten distinct colours show the surface is shaded by height, not
					// drawn in a single colour.
					Assert.True(colours.Count > 10);
				}
			}
		}
	}
}
