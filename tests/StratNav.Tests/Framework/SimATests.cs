using System;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Algebra.Variables;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Fluctuation;
using Evdavik.Properties;
using norlebex.Jitter;
using Evdavik.DropZone;
using Evdavik.Sim;
using Xunit;
using SimOptions = Evdavik.DropZone.SimOptions;

namespace StratNav.Tests
{
	/// <summary>
	/// The Monte-Carlo core: random numbers of the destiny (013) for two risks, collected per loop
	/// by the drop zone (071) into findings (078) as the simulator does it.
	/// </summary>
	public class SimATests
	{
		const int Loops = 20000;

		/// <summary>
		/// Two risks, fire ~ Normal(100, 10) and storm ~ Uniform(0, 50), drawn per period from
		/// the default generator seeded by the Randomizer; their values and their sum go to the
		/// drop zone, which gives the findings.
		/// </summary>
		static Findings Simulate(string seed, int loops = Loops)
		{
			var randomizer = Central.Instance.Get(Randomizer.Key);
			randomizer.Seed = seed;

			var composer = new DestinyComposer();
			var fire = composer.RegisterD(NormalDistribution.Create(100, 10), Destiny.Drawing.PerPeriod, "Feuer");
			var storm = composer.RegisterD(UniformDistribution.Create(0, 50), Destiny.Drawing.PerPeriod, "Sturm");
			var destiny = new DestinyLife(composer);
			var rp = new RandomParameter();
			destiny.CreateDispensation(rp, new Destiny.DestinyPollProvider(destiny.GetDispenser()), rp.Thread, 1);
			destiny.Start(loops, 1);

			var names = new[] { "Feuer", "Sturm", "Gesamt" }.Select(n => new ResultName(n, 0, 0)).ToArray();
			var dz = new DropZone(loops, SimOptions.none) { Niveaus = new RequestedNiveaus(new[] { 0.95, 0.99 }).CreateFinal(), Problems = new Problems() };
			foreach (var n in names)
				dz.AddObservation(new ResultTechnique(n.Name, new ResultField(n, ResultType.StdAbw | ResultType.Quantile | ResultType.Histogram), new Competence(0, 0)));
			dz.Initialize();
			var dv = dz.CreateDropVector(0, new IResultNameComparer());
			var push = names.Select(n => dv[n]).ToArray();

			for (int loop = 0; loop < loops; loop++)
			{
				rp.Loop = loop;
				destiny.StartLoop(rp);
				rp.SetPeriod(0);
				destiny.StartPeriod(rp);
				double f = rp.CurrentPoll[fire], s = rp.CurrentPoll[storm];
				push[0].SetRegular(f);
				push[1].SetRegular(s);
				push[2].SetRegular(f + s);
				destiny.EndLoop(rp);
				dz.Drop(dv);
			}
			destiny.Stop();
			dz.CloseWriting();

			var findings = new Findings();
			foreach (var item in dz.GetResultItems())
				item.ProduceResult(new ResultParam(0, findings, loops, dz.Problems));
			return findings;
		}

		[Fact]
		public void TwoRisksSimulatedWithFixedSeedMatchTheirDistributions()
		{
			var a = Simulate("4711");
			var b = Simulate("4711");
			var c = Simulate("815");

			var total = a.Result["Gesamt"];
			// the same seed gives the same results, another seed other ones
			Assert.Equal(total.mw, b.Result["Gesamt"].mw);
			Assert.Equal(total.Quantilwert(0.99), b.Result["Gesamt"].Quantilwert(0.99));
			Assert.NotEqual(total.mw, c.Result["Gesamt"].mw);

			// Normal(100,10): mean 100, sd 10, 99% quantile 123.3; Uniform(0,50): mean 25, sd 14.43, 95% quantile 47.5
			var fire = a.Result["Feuer"];
			var storm = a.Result["Sturm"];
			Assert.InRange(fire.mw, 99.5, 100.5);
			Assert.InRange(fire.mabw, 9.7, 10.3);
			Assert.InRange(fire.Quantilwert(0.99), 122.0, 124.6);
			Assert.InRange(storm.mw, 24.6, 25.4);
			Assert.InRange(storm.mabw, 14.0, 14.9);
			Assert.InRange(storm.Quantilwert(0.95), 47.0, 48.0);
			Assert.InRange(storm.Quantilwert(0.99), 49.2, 50.0);
			// the sum: mean 125, sd sqrt(100 + 208.3) = 17.56
			Assert.InRange(total.mw, 124.3, 125.7);
			Assert.InRange(total.mabw, 17.1, 18.0);
			Assert.Equal(Loops, total.regularsamples);

			// the histogram holds all loops and lies within the range of the values
			Assert.NotNull(total.Histogram);
			Assert.Equal(1.0, total.Histogram.TotalFrequency, 3);
			Assert.True(total.Histogram.cluster.First().lowerlimit >= 40 && total.Histogram.cluster.Last().upperlimit <= 220);
			// the storm histogram is flat: no cluster holds much more than its share
			var sh = storm.Histogram.cluster;
			Assert.True(sh.Max(x => x.frequence) < 3.0 / sh.Length);
		}
	
		/// <summary>Collects the same normal values once fully and once with the median-shortened quantiles.</summary>
		static Result Collect(SimOptions options, ResultType results)
		{
			var name = new ResultName("X", 0, 0);
			var dz = new DropZone(10000, options) { Niveaus = new RequestedNiveaus(new[] { 0.95, 0.99 }).CreateFinal(), Problems = new Problems() };
			dz.AddObservation(new ResultTechnique("X", new ResultField(name, results), new Competence(0, 0)));
			dz.Initialize();
			var dv = dz.CreateDropVector(0, new IResultNameComparer());
			var normal = new NormalDistribution { Mu = 50, Sigma = 5, Generator = new XorShift128Generator(3) };
			for (int i = 0; i < 10000; i++)
			{
				dv[name].SetRegular(normal.Draw());
				dz.Drop(dv);
			}
			var findings = new Findings();
			foreach (var item in dz.GetResultItems())
				item.ProduceResult(new ResultParam(0, findings, 10000, dz.Problems));
			return findings.Result["X"];
		}

		[Fact]
		public void ShortenedQuantilesKeepOnlyTheUpperEndButGiveTheSameFigures()
		{
			var full = Collect(SimOptions.none, ResultType.StdAbw | ResultType.Quantile | ResultType.Histogram);
			var shortened = Collect(SimOptions.MedianQuantilShortened, ResultType.StdAbw | ResultType.Quantile);
			Assert.Equal(full.mw, shortened.mw, 6);
			Assert.Equal(full.mabw, shortened.mabw, 2);
			Assert.Equal(full.Quantilwert(0.95), shortened.Quantilwert(0.95), 9);
			Assert.Equal(full.Quantilwert(0.99), shortened.Quantilwert(0.99), 9);
			Assert.Equal(full.CVar(0.99), shortened.CVar(0.99), 6);
		}

		/// <summary>A histogram with a wide gap, saved with a result and read back, keeps its counts.</summary>
		[Fact]
		public void SavedHistogramWithAGapKeepsItsCounts()
		{
			var values = Enumerable.Range(0, 400).Select(i => i % 4 == 3 ? 100 + i / 100.0 : i / 100.0).ToArray();
			var saved = new Result(new ResultName("X", 0, 0)) { regularsamples = values.Length, Histogram = new histogram(values, false) };
			var doc = new System.Xml.XmlDocument();
			saved.WriteXml((System.Xml.XmlElement)doc.AppendChild(doc.CreateElement("result")));
			var read = new Result(doc.DocumentElement).Histogram.cluster;
			Assert.Equal(saved.Histogram.cluster.Select(c => c.absolute), read.Select(c => c.absolute));
		}

		/// <summary>A histogram saved with a result and read back keeps its cluster width.</summary>
		[Fact]
		public void SavedHistogramKeepsItsClusterWidth()
		{
			var values = Enumerable.Range(0, 400).Select(i => i / 100.0).ToArray();
			var saved = new Result(new ResultName("X", 0, 0)) { regularsamples = values.Length, Histogram = new histogram(values, false) };
			var doc = new System.Xml.XmlDocument();
			saved.WriteXml((System.Xml.XmlElement)doc.AppendChild(doc.CreateElement("result")));
			Assert.NotEqual(0, saved.Histogram.Scale.ClusterWidth);
			Assert.Equal(saved.Histogram.Scale.ClusterWidth, new Result(doc.DocumentElement).Histogram.Scale.ClusterWidth, 9);
		}

		/// <summary>The constant has weight pd, the aborted value 1-pd, also at pd 0 and 1.</summary>
		[Fact]
		public void TwoValueHistogramAtPdZeroAndOneHoldsTheValueOfWeightOne()
		{
			Assert.Equal(2f, new histogram(5, 0, 2).cluster.Single().lowerlimit);
			Assert.Equal(5f, new histogram(5, 1, 2).cluster.Single().lowerlimit);
		}

		/// <summary>A result that is 0 in 90 of 100 runs: the constant's own cluster holds 0.9 at 0.</summary>
		[Fact]
		public void AlmostConstantHistogramGivesTheConstantItsShare()
		{
			var item = new AlmostConstantItem(new ResultName("X", 0, 0), ResultType.StdAbw | ResultType.Histogram, new NiveauCache(new[] { 0.95 }), 0, 90, Enumerable.Range(1, 10).Select(i => (double)i));
			var findings = new Findings();
			item.ProduceResult(new ResultParam(0, findings, 100, new Problems()));
			var first = findings.Result["X"].Histogram.cluster.First();
			Assert.Equal((0f, 0f), (first.lowerlimit, first.upperlimit));
			Assert.Equal(0.9, first.frequence, 4);
		}

		/// <summary>A non-finite sample is left out of the deviation as it is out of the mean.</summary>
		[Fact]
		public void NonFiniteSampleIsLeftOutOfTheDeviation()
		{
			var r = new Result(new ResultName("X", 0, 0));
			r.InitializeAll(new BufVector(new[] { 1.0, double.NaN, 3.0 }), new NiveauCache(new[] { 0.95 }), false);
			Assert.Equal((2.0, 1.0), (r.mw, r.mabw));
		}

		[Fact]
		public void BetaDrawsComeFromTwoGammaDraws()
		{
			foreach (var (a, b) in new[] { (2.0, 5.0), (0.5, 2.0) })
			{
				var beta = new BetaDistribution(a, b, new XorShift128Generator(11));
				var x = Enumerable.Range(0, 20000).Select(_ => beta.Draw()).ToArray();
				double mean = a / (a + b), variance = a * b / ((a + b) * (a + b) * (a + b + 1));
				Assert.InRange(x.Average(), mean - 0.006, mean + 0.006);
				Assert.InRange(x.Select(v => (v - mean) * (v - mean)).Average(), variance * 0.95, variance * 1.05);
				Assert.True(x.All(v => v >= 0 && v <= 1));
			}
		}

		/// <summary>Values saved for two periods of the same loop and dispenser both stay in the file.</summary>
		[Fact]
		public void SavedValuesOfTwoPeriodsKeepTheirOwnCells()
		{
			var composer = new DestinyComposer();
			composer.RegisterD(UniformDistribution.Create(0, 1), Destiny.Drawing.PerPeriod, "X");
			var file = System.IO.Path.GetTempFileName();
			var saving = new DestinyLifeSaving(file, composer);
			saving.Start(1, 2);
			saving.Save(0, 0, 0, 1.5);
			saving.Save(0, 1, 0, 2.5);
			saving.Stop();
			var bytes = System.IO.File.ReadAllBytes(file);
			System.IO.File.Delete(file);
			Assert.Equal(new[] { 1.5, 2.5 }, new[] { BitConverter.ToDouble(bytes, bytes.Length - 16), BitConverter.ToDouble(bytes, bytes.Length - 8) });
		}

		#region a small model simulated by the simulator of the frames

		/// <summary>Loss of a period: fire and storm drawn from the destiny, written to "Schaden".</summary>
		class RiskEffect : Effect
		{
			Int<Dispenser> m_fire, m_storm;

			public override void Initialize(Initializer ini)
			{
				if (ini.action == IniAction.random)
				{
					m_fire = ini.destiny.RegisterD(NormalDistribution.Create(100, 10), Destiny.Drawing.PerPeriod, "Feuer");
					m_storm = ini.destiny.RegisterD(UniformDistribution.Create(0, 50), Destiny.Drawing.PerPeriod, "Sturm");
				}
			}

			public override void Claim(EffectedPositions ep) => ep.Add("Schaden", op.Write);

			public override IAction CreateStagedAction(ActionCreateParam param)
				=> param.stage == StageID.regular ? new RiskAction(this, param.CreateCompetence()) : null;

			class RiskAction : IAction
			{
				readonly RiskEffect m_e;
				public RiskAction(RiskEffect e, ICompetence c) { m_e = e; Competence = c; }
				public ICompetence Competence { get; }
				public void Initialize(ActionParameter param) { }
				public void Action(ActionParameter param)
					=> param.simperiod["Schaden"] = param.RandomSample[m_e.m_fire] + param.RandomSample[m_e.m_storm];
			}
		}

		class RiskComponent : SimComponent
		{
			readonly RiskEffect m_effect = new RiskEffect();
			public override void CreateComponent(SimSetup setup) { }
			public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
			{
				ini.AddEffect(m_effect);
				ini.AddResult(new AllResultsUncompiled(ini.Competence));
			}
		}

		/// <summary>Requests profit and loss of every period.</summary>
		class ModelFrame : SimulationFrame
		{
			public override bool CreateResults(SimulationContext context, AlternativePeriod ini)
			{
				foreach (var name in new[] { "Ergebnis", "Schaden" })
					ini.ResultInitializer.AddResult(new ResultRequest(name, ini) { Field = { Results = ResultType.StdAbw | ResultType.Quantile | ResultType.Histogram } });
				return true;
			}
		}

		static Findings SimulateModel(string seed, int loops, Action<SimSetup> addComponents = null)
		{
			Central.Instance.Get(Randomizer.Key).Seed = seed;
			var t = new PropertyTemplate<PropertyProvider>("Plan");
			t.AddValues(new PropertyValueTemplate[] { new PropertyDataTemplate<double>("Umsatz"), new PropertyDataTemplate<double>("Schaden"),
				new PropertyFormulaTemplate<double>("Ergebnis", "Umsatz-Schaden") });
			t.Initialize();
			var plan = t.CreateProvider(true);
			plan["Umsatz"] = 1000;

			var frame = new ModelFrame();
			var setup = new SimSetup(loops, 1, SimOptions.none, new RequestedNiveaus(new[] { 0.95, 0.99 }), frame);
			setup.SetTemplate(t, t);
			setup.PrevPeriods = new[] { plan };
			setup.AddAlternative(1, new[] { plan });
			setup.AddComponent(new RiskComponent { name = "Risiken" });
			addComponents?.Invoke(setup);
			setup.CreateComponents();

			var sim = new SimBase2(setup) { Problems = new Problems() };
			sim.Start();
			sim.run();
			return sim.Ergebnisse;
		}

		[Fact]
		public void SmallModelIsSimulatedByTheSimulator()
		{
			var a = SimulateModel("4711", 5000);
			var b = SimulateModel("4711", 5000);
			var profit = a.Result["Ergebnis"];
			Assert.Equal(profit.mw, b.Result["Ergebnis"].mw);
			// 1000 - (Normal(100,10) + Uniform(0,50)): mean 875, sd 17.56; losses are low values
			Assert.InRange(profit.mw, 873.5, 876.5);
			Assert.InRange(profit.mabw, 16.8, 18.3);
			Assert.InRange(a.Result["Schaden"].mw, 123.5, 126.5);
			Assert.NotNull(profit.Histogram);
		}

		/// <summary>Planning uncertainty "Markt": a fixed rate through an additive elasticity.</summary>
		class MarketElasticity : IElast, IJitterSourceProvider
		{
			readonly double m_rate, m_elast;
			public MarketElasticity(double rate, double elast) { m_rate = rate; m_elast = elast; }
			public IJitterSourceProvider SourceProvider => this;
			public IJitterSource CreateJitterSource(ICompetence competence) => new JitterConstantSource("Markt", m_rate);
			public ElasticityImpact CreateElasticityImpact(IJitterSource source) => new ElasticityImpactAdd(source, m_elast);
		}

		/// <summary>Scales the revenue of every period by the factor of fluctuation "Markt" (as the plan fluctuation components do).</summary>
		class RevenueEffect : Effect
		{
			public FluctuationImpactEffect Fluctuation;
			public RevenueEffect() { Rank = 300; }
			public override void Claim(EffectedPositions ep) => ep.Add("Umsatz", op.Write);
			public override IAction CreateStagedAction(ActionCreateParam param)
				=> param.stage == StageID.regular ? new RevenueAction(Fluctuation, param.CreateCompetence()) : null;

			class RevenueAction : IAction
			{
				readonly FluctuationImpactEffect m_fie;
				IReadOnlyAccessor<double> m_factor;
				public RevenueAction(FluctuationImpactEffect fie, ICompetence c) { m_fie = fie; Competence = c; }
				public ICompetence Competence { get; }
				public void Initialize(ActionParameter param) => m_factor = m_fie.ReadOnlyAccessorOf(param.SimTemplate, StringID<Fluct>.Create("Markt").ID);
				public void Action(ActionParameter param) => param.simperiod["Umsatz"] = param.simperiod["Umsatz"] * m_factor[param.simperiod];
			}
		}

		class RevenueComponent : SimComponent
		{
			readonly RevenueEffect m_effect = new RevenueEffect();
			public override void CreateComponent(SimSetup setup) { }
			public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
			{
				m_effect.Fluctuation = ini.FindEffect<FluctuationImpactEffect>();
				ini.AddEffect(m_effect);
			}
		}

		static Findings SimulateWithPU(double rate, double elasticity) => SimulateModel("4711", 2000, setup =>
		{
			var markt = StringID<Fluct>.Create("Markt");
			var fie = new MarketElasticity(rate, elasticity);
			setup.Context.Set(Ftx.Planungsunsicherheiten, new FluctuationSet("PU",
				new IFluctuation[] { new SimpleFluctuation(markt, new IInfluence[] { new SingleInfluence(GenericPosition.Create("Umsatz")) }) }));
			setup.AddComponent(new FluctuationImpactComponent(FluctuationImpact.Create(markt, new IElast[] { fie }, null)) { name = "Fluctuation" });
			setup.AddComponent(new RevenueComponent { name = "Umsatz" });
		});

		/// <summary>The fluctuation component of the program, with the impacts the planning settings define.</summary>
		class FluctuationImpactComponent : FluctuationComponent
		{
			readonly IFluctuationImpact m_impact;
			public FluctuationImpactComponent(IFluctuationImpact impact) { m_impact = impact; }
			public override void CreateComponent(SimSetup setup)
			{
				base.CreateComponent(setup);
				m_effect.AddImpact(m_impact);
			}
		}

		[Fact]
		public void PlanningUncertaintyScalesTheRevenueAsSet()
		{
			// market +10% with elasticity 2: revenue 1000 * (1 + 0.1 * 2) = 1200, profit 1200 - 125 = 1075
			var up = SimulateWithPU(0.1, 2).Result["Ergebnis"];
			Assert.InRange(up.mw, 1073, 1077);
			// market -5% with elasticity 1: revenue 950, profit 825; the spread stays that of the losses
			var down = SimulateWithPU(-0.05, 1).Result["Ergebnis"];
			Assert.InRange(down.mw, 823, 827);
			Assert.InRange(down.mabw, 16.5, 18.6);
		}

		/// <summary>The analysis threads of a run share one level cache: several threads asking it for the same new
		/// periods at once all get one time-adjusted cache per period, and none throws.</summary>
		[Fact]
		public void LevelCacheIsFilledByParallelThreads()
		{
			var cache = new NiveauCache(new[] { 0.05, 0.5, 0.95 });
			var start = new System.Threading.Barrier(8);
			// Each task runs on a thread of its own, and a task's exception fails the test at Result.
			var got = Enumerable.Range(0, 8).Select(t => System.Threading.Tasks.Task.Factory.StartNew(() =>
			{
				start.SignalAndWait();
				return Enumerable.Range(0, 300).Select(cache.IncludeTimeAdjusted).ToArray();
			}, System.Threading.Tasks.TaskCreationOptions.LongRunning)).ToArray().Select(t => t.Result).ToArray();
			for (int period = 0; period < 300; period++)
				Assert.All(got, g => Assert.Same(got[0][period], g[period]));
			Assert.Equal(5, cache.IncludeTimeAdjusted(7).Length);
		}

		/// <summary>A worker thread that left on a user abort before the master handed it the next episode still
		/// counts as finished, so the master's wait for that episode ends.</summary>
		[Fact]
		public void WorkerGoneOnAbortStaysFinishedForTheNextEpisode()
		{
			var termination = new Evdavik.Threading.TerminationManager();
			var worker = new Evdavik.Threading.SystemThread(0, termination);
			var thread = new System.Threading.Thread(worker.Run) { IsBackground = true };
			thread.Start();
			termination.RequestUserAbort();
			Assert.True(thread.Join(10000));
			worker.StartEpisode(new Evdavik.Threading.JobPool());
			Assert.True(worker.EpisodeFinished.WaitOne(0));
		}

		#endregion
}
}
