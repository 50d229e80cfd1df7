/*
 * Runs a Monte Carlo simulation of a multi-period process and reduces each period's samples to a
 * mean and a lower and upper quantile for charts. In each period the value is a random factor plus
 * a carry-over term from earlier periods. SetPU must be called before Run to fill each period's
 * distributions, cap and factor. Run then fills the per-period result buffers and summaries that
 * Result, CreateImage and CreateBigImage read. Summary is the shared path from stored summaries to
 * chart values, optionally scaled by a per-period base value.
 */
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.DropZone;
using Evdavik.Sim;
using System;
using System.Drawing;
using System.Linq;
using System.IO;
using System.Windows.Forms.DataVisualization.Charting;

namespace norlebex.Risiken
{
	class ARProcessSimulation
	{
		internal class APeriod
		{
			public IDistribution normal, dreieck;
			public double factor;
			public double begrenzung;
			public double ewVorperiode;
			public FullBufferedFixedItem results;
			public Evdavik.DropZone.Summary summary;
		}

		readonly APeriod[] items;

		/// <summary>
		/// Number of simulated paths; each period's result buffer is created with this many slots.
		/// </summary>
		const int loops = 10000;

		public const int width = 150;
		public const int height = 20;

		/// <summary>
		/// Quantile levels 0.05 and 0.95; Summary reads quantile[0] and quantile[1] as the lower
		/// and upper band.
		/// </summary>
		readonly NiveauCache nc = new NiveauCache(new double[] { .05, .95 }, true);

		public readonly int periods;
		readonly bool BelowZero;
		public ARProcessSimulation(int periods, bool belowZero)
		{
			this.periods = periods;
			items = new APeriod[periods];

			items = new APeriod[periods];
			for (int i = 0; i < periods; i++)
			{
				items[i] = new APeriod { results = new FullBufferedFixedItem(null, 0, loops, ResultType.Vector, nc) };
			}

			BelowZero = belowZero;
		}

		public void SetPU(IPlanungsunsicherheitenPerNameAndPeriod pu)
		{
			for (int i = 0; i < periods; i++)
			{
				// Periods beyond the last entry reuse it, so with pu.Length 2 and 4 periods,
				// periods 1 to 3 all take pu[1]; every period gets the same ewVorperiode from
				// pu.Current.
				SetPU(items[i], pu[Math.Min(i, pu.Length - 1)], pu.Current.ErwartungswertSchwankungAnalytisch);
			}
		}

		static void SetPU(APeriod ap, IPlanungsunsicherheit pu, double ewVorperiode)
		{

			// Both factors are centred on 1: a missing spread becomes Constant(1), and the
			// triangle's bounds are shifted by +1 so relative deviations act as multipliers.
			if (pu.Normal.HasValue)
				ap.normal = NormalDistribution.Create(1, pu.Normal.Value);
			else
				ap.normal = new Constant(1);

			if (pu.Dreieck != null && pu.Dreieck.IsValid)
				ap.dreieck = TriangularDistribution.Create(pu.Dreieck.minimum + 1, pu.Dreieck.normal + 1, pu.Dreieck.maximum + 1);
			else
				ap.dreieck = new Constant(1);

			// The cap is shifted by +1 like the triangle; a missing or NaN cap becomes
			// double.MaxValue, so nothing is capped.
			if (pu.Begrenzung == null || double.IsNaN(pu.Begrenzung.Value))
				ap.begrenzung = double.MaxValue;
			else
				ap.begrenzung = pu.Begrenzung.Value + 1;

			if (pu.ARParameter != null)
				ap.factor = pu.ARParameter.A1;
			else
				ap.factor = 0;

			ap.ewVorperiode = ewVorperiode;
		}

		public void Run()
		{
			for (int i = 0; i < periods; i++)
				items[i].results.Reset();

			for (int i = 0; i < loops; i++)
			{
				// Each path restarts the carry-over at 0.
				double lastdraw = 0;
				for (int j = 0; j < periods; j++)
				{
					var ap = items[j];
					var draw = ap.normal.Draw() * ap.dreieck.Draw();
					var ew = lastdraw + draw;
					// Clamping changes only the stored value; the carry-over below still uses the
					// unclamped draw.
					ap.results.PushRegular(ew < 0 && !BelowZero ? 0 : ew > ap.begrenzung ? ap.begrenzung : ew);
					// With factor 0.5, ewVorperiode 1 and draw 1.2, lastdraw becomes 0.1, so a
					// next draw of 0.9 stores 1.0; factor 0 makes periods independent.
					lastdraw = lastdraw + (draw - ap.ewVorperiode) * ap.factor;
				}
			}

			var buffer = new BufVector(loops);
			for (int i = 0; i < periods; i++)
			{
				items[i].results.GetVector(buffer);
				var summary = new Evdavik.DropZone.Summary(new ResultName("X", 0, 0));
				summary.InitializeAll(buffer, nc, false, false);
				items[i].summary = summary;
			}
		}

		PURangeChartFormatter.Summary Summary(int period, IBasiswerte basis)
		{
			try
			{
				var item = items[period].summary;
				// Before Run the summary is null, which yields NaN values; any exception yields a
				// zero-filled default.
				if (item == null)
					return new PURangeChartFormatter.Summary
					{
						mw = double.NaN,
						qlower = double.NaN,
						qupper = double.NaN
					};
				var value = new PURangeChartFormatter.Summary
				{
					mw = item.mw,
					qlower = item.quantile[0].value,
					qupper = item.quantile[1].value
				};
				// With a basis, mean and both bounds are multiplied by that period's base value.
				if (basis != null)
				{
					var bv = basis.GetBaseValue(period);
					value.mw *= bv;
					value.qlower *= bv;
					value.qupper *= bv;
				}
				return value;
			}
			catch (Exception )
			{
				return default(PURangeChartFormatter.Summary);
			}
		}

		public Evdavik.DropZone.Summary Result(int period)
		{
			return items[period].summary;
		}

		public Image CreateImage(IBasiswerte basis)
		{
			var img = new Bitmap(width, height);
			try
			{
				using (Graphics g = Graphics.FromImage(img))
				{
					g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
					g.FillRectangle(Brushes.White, 0, 0, width, height);

					// The scale spans the lowest lower bound to the highest upper bound over all
					// periods; max never starts below 0 and a negative min is raised to 0.
					var min = double.MaxValue;
					double max = 0;
					for (int i = 0; i < periods; i++)
					{
						var v = Summary(i, basis);
						min = Math.Min(v.qlower, min);
						max = Math.Max(v.qupper, max);
					}

					if (min < 0)
						min = 0;

					// Equal bounds, such as all zeros, draw a flat line across the middle.
					if (max == min)
					{
						g.DrawLine(Pens.DarkBlue, new Point(0, height / 2), new Point(width, height / 2));
					}
					else
					{
						var range = max - min;
						// A NaN bound, e.g. from a period not yet run, makes the range NaN and
						// leaves the image white.
						if (double.IsNaN(range))
							return img;

						// Pixels per unit with a 1-pixel margin; y is flipped so larger values sit
						// higher.
						var drawheight = (height - 2) / (float)range;

						// Band polygon: lower bounds run left to right in the first half, upper
						// bounds are written from the end so they run back right to left; with 3
						// periods, i=0 fills slots 0 and 5, i=2 fills 2 and 3.
						var dataUpper = new PointF[periods * 2];
						var dataMid = new PointF[periods];
						// Periods span the full width, e.g. 6 periods give x = 0, 30, …, 150.
						float scale = width / (float)(periods - 1);
						int index = dataUpper.Length - 1;
						for (int i = 0; i < periods; i++)
						{
							var elem = Summary(i, basis);
							var x = i * scale;
							dataMid[i] = new PointF(x, (height - 1) - (float)((elem.mw - min) * drawheight));
							dataUpper[i] = new PointF(x, (height - 1) - (float)((elem.qlower - min) * drawheight));
							dataUpper[index--] = new PointF(x, (height - 1) - (float)((elem.qupper - min) * drawheight));
						}

						g.FillPolygon(Brushes.LightBlue, dataUpper);
						g.DrawLines(Pens.DarkBlue, dataMid);
					}
				}
			}
			catch (Exception )
			{ }

			return img;
		}

		public Image CreateBigImage(DateTime startyear, IBasiswerte basis)
		{
			using (var chart_ = new Chart
			{
				Size = new Size(300, 200),
			})
			{

			chart_.BeginInit();
			var formatter = new PURangeChartFormatter(chart_, System.Globalization.CultureInfo.CurrentCulture);
			formatter.BorderAndFrame();

			var area = chart_.ChartAreas.Add("Default");
			formatter.AreaBackground(area);
			formatter.CreateSeries(new PeriodLabel(startyear), Enumerable.Range(0, periods).Select(i => Summary(i, basis)).ToArray(), .05, Color.Blue, true);
			formatter.Axis(area);

			{
				// The stream stays open, as an Image loaded from a stream needs it while the image
				// is in use.
				var stream = new MemoryStream();
				chart_.SaveImage(stream, ChartImageFormat.Png);
				stream.Position = 0;
				return Image.FromStream(stream);
			}
			}
		}
	}
}
