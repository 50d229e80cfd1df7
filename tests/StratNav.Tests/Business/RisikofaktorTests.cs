/*
 * Builds risk factors from process chains: random walk, ARMA(2,1), Bezier curve and meta random
 * walk. They are passed as RFProcessArg to an RFEffect, which a small interest model reads through
 * the factor Marge. Zinsaufwand runs 2000 runs with a fixed seed on a credit of 1000 and returns
 * one period's interest result, so each assertion is 1000 times Marge in that period. Every chain
 * is built in the same order (process with noise, direct, formula or none, no limit) and validated
 * before its parameters are set. The constructor replaces global state: the translator and the
 * factor definitions that name the four IDs used here.
 */
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.DropZone;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Processes.EpsProcesses;
using norlebex.Risikofaktor;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Risk factors (059): factors defined by processes and a formula are simulated and drive the plan.</summary>
	public class RisikofaktorTests
	{
		/// <summary>
		/// Horizon handed to every RFProcessArg and RFEffect. Arma21 sets m for exactly these years
		/// 0 to 2.
		/// </summary>
		const int Years = 3;

		/// <summary>
		/// Runs before each test and overwrites the central translator and the definitions factory
		/// for all later code.
		/// </summary>
		public RisikofaktorTests()
		{
			Central.Instance.Set(Evdavik.Sole.Translator, (ILocalizeString)new Evdavik.GlobalRes.DesignTimeStrings());
			// The definitions list every factor ID the tests create: Zins, Kurve, Zins2 and Marge.
			TSSetup._Definitions = () => new Evdavik.TimeSeries.Data.RFSysDefinitions(new ITSDef[] {
				new RFDef { ID = "Zins", label = "Zins" }, new RFDef { ID = "Kurve", label = "Kurve" }, new RFDef { ID = "Zins2", label = "Zins2" }, new RFDef { ID = "Marge", label = "Marge" } });
		}

		/// <summary>A factor that starts at the value and moves as a random walk with the given deviation.</summary>
		static RFProcessArg Faktor(string id, double start, double sigma, string formula = null)
		{
			// A random walk with normal noise, fed directly. The formula stage is RFNoFormula
			// unless a formula is given.
			var chain = new RFProcessChain(new RFRandomWalk(), new RFNormal());
			chain.Add(new RFProcessDirect());
			chain.Add(formula == null ? (RFProcess)new RFNoFormula() : new RFFormulaProcess());
			chain.Add(new RFLimitUnlimited());
			var param = new RFParameterSet();
			// Validate sees the empty set before sigma, the start value and the formula are
			// assigned.
			chain.Validate(param);
			param["sigma"] = sigma;
			// The start value is stored for year -1, the year before the first simulated year.
			param["Y", -1, ParamType.Double] = start;
			// Only a derived factor such as Marge gets a formula. Its own sigma and start are
			// passed as 0.
			if (formula != null) param["Formula", ParamType.Formula] = formula;
			return new RFProcessArg(id, param, chain, -4, Years);
		}

		/// <summary>An ARMA(2,1) factor with mean reversion (RFARMA21) without noise: Y is 1 and YBar 2 in the years -2 and -1, the
		/// other parameters 0 unless given.</summary>
		static RFProcessArg Arma21(string id, params (string name, double value)[] values)
		{
			var chain = new RFProcessChain(new RFARMA21(), new RFNormal());
			chain.Add(new RFProcessDirect());
			chain.Add(new RFNoFormula());
			chain.Add(new RFLimitUnlimited());
			var param = new RFParameterSet();
			chain.Validate(param);
			// Every parameter in this list starts at 0, and the caller's values then override
			// them. T is not in the list, so it is set only when a caller passes it.
			foreach (var name in new[] { "sigma", "a0", "a1", "a2", "a3", "a4", "a5", "wybar", "ay", "YDoubleBar", "epsilon" }) param[name] = 0.0;
			// Years -2 and -1 give the recursion its two earlier values, Y = 1 and YBar = 2.
			for (int t = -2; t < 0; t++) { param["Y", t, ParamType.Double] = 1.0; param["YBar", t, ParamType.Double] = 2.0; }
			for (int t = 0; t < Years; t++) param["m", t, ParamType.Double] = 0.0;
			foreach (var v in values) param[v.name] = v.value;
			return new RFProcessArg(id, param, chain, -4, Years);
		}

		/// <summary>A factor following a curve given by its four Bezier control points (year, value), without noise.</summary>
		static RFProcessArg Kurve(string id, params (float year, float value)[] points)
		{
			// The process is shaped by the Bezier control points. sigma and a4 are set to 0, and
			// the class comment describes the curve as without noise.
			var chain = new RFProcessChain(new norlebex.Risikofaktor.Simplified.SimplifiedGrafikProcess(), new RFNormal());
			chain.Add(new RFProcessDirect());
			chain.Add(new RFNoFormula());
			chain.Add(new RFLimitUnlimited());
			var param = new RFParameterSet();
			chain.Validate(param);
			param["sigma"] = 0.0;
			param["a4"] = 0.0;
			for (int i = 0; i < 4; i++)
			{
				// points must hold at least four entries, or points[i] throws.
				param["BezX", i, ParamType.PROCESS] = (double)points[i].year;
				param["BezY", i, ParamType.PROCESS] = (double)points[i].value;
			}
			return new RFProcessArg(id, param, chain, -4, Years);
		}

		/// <summary>Books the interest of the credit at the rate of factor "Marge" of the thread.</summary>
		class ZinsEffect : Effect
		{
			readonly IThreadedFaktoreninventar m_rf;
			/// <summary>
			/// Rank 300 sets this effect's place among the period's effects.
			/// </summary>
			public ZinsEffect(IThreadedFaktoreninventar rf) { m_rf = rf; Rank = 300; }
			/// <summary>
			/// Claims write access to Zinsaufwand, the only value it sets.
			/// </summary>
			public override void Claim(EffectedPositions ep) => ep.Add("Zinsaufwand", op.Write);
			/// <summary>
			/// Only the regular stage gets an action; every other stage gets null.
			/// </summary>
			public override IAction CreateStagedAction(ActionCreateParam param)
				=> param.stage == StageID.regular ? new ZinsAction(m_rf, param.CreateCompetence()) : null;

			class ZinsAction : IAction
			{
				readonly IThreadedFaktoreninventar m_rf;
				public ZinsAction(IThreadedFaktoreninventar rf, ICompetence c) { m_rf = rf; Competence = c; }
				public ICompetence Competence { get; }
				public void Initialize(ActionParameter param) { }
				/// <summary>
				/// Interest is Kredit times this thread's Marge for the period. With 1000 and 0.07
				/// that is 70.
				/// </summary>
				public void Action(ActionParameter param) => param.simperiod["Zinsaufwand"] = param.simperiod["Kredit"] * m_rf[Competence.Thread]["Marge"][param.Period];
			}
		}

		class ZinsComponent : SimComponent
		{
			/// <summary>
			/// The same RFEffect is added as an effect and also handed to ZinsEffect, which reads
			/// it as the factor inventory.
			/// </summary>
			readonly RFEffect m_rf;
			public ZinsComponent(RFEffect rf) { m_rf = rf; }
			public override void CreateComponent(SimSetup setup) { }
			public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
			{
				// The factor effect is added before the interest effect that reads it.
				ini.AddEffect(m_rf);
				ini.AddEffect(new ZinsEffect(m_rf));
				ini.AddResult(new AllResultsUncompiled(ini.Competence));
			}
		}

		class ModelFrame : SimulationFrame
		{
			public override bool CreateResults(SimulationContext context, AlternativePeriod ini)
			{
				ini.ResultInitializer.AddResult(new ResultRequest("Zinsaufwand", ini) { Field = { Results = ResultType.StdAbw | ResultType.Quantile } });
				return true;
			}
		}

		/// <summary>
		/// The alternative has period + 1 copies of the plan, so period 2 runs three periods. The
		/// result is read at that period, index 0.
		/// </summary>
		static Result Zinsaufwand(RFEffect rf, int period = 0)
		{
			Central.Instance.Get(Randomizer.Key).Seed = "4711";
			var t = new PropertyTemplate<PropertyProvider>("Plan");
			t.AddValues(new PropertyValueTemplate[] { new PropertyDataTemplate<double>("Kredit"), new PropertyDataTemplate<double>("Zinsaufwand") });
			t.Initialize();
			var plan = t.CreateProvider(true);
			// Only Kredit is set; Zinsaufwand is written by ZinsAction.
			plan["Kredit"] = 1000;

			var setup = new SimSetup(2000, 1, Evdavik.DropZone.SimOptions.none, new RequestedNiveaus(new[] { 0.95 }), new ModelFrame());
			setup.SetTemplate(t, t);
			setup.PrevPeriods = new[] { plan };
			setup.AddAlternative(period + 1, Enumerable.Repeat(plan, period + 1).ToArray());
			setup.AddComponent(new ZinsComponent(rf) { name = "Zins" });
			setup.CreateComponents();

			var sim = new SimBase2(setup) { Problems = new Problems() };
			sim.Start();
			sim.run();
			return sim.Ergebnisse.Result["Zinsaufwand", period, 0];
		}

		[Fact]
		public void FactorDefinedByFormulaDrivesTheSimulation()
		{
			// "Zins" is a random walk from 5% with deviation 1%, "Kurve" a flat curve at 2%; "Marge" is the formula Zins + Kurve
			var rf = new RFEffect(new[] { Faktor("Zins", 0.05, 0.01), Kurve("Kurve", (0, 0.02f), (1, 0.02f), (2, 0.02f), (3, 0.02f)), Faktor("Marge", 0, 0, "Zins+Kurve") }, null, Years);
			// Marge = 0.05 + 0.02 = 0.07, so the mean interest is 70.
			var r = Zinsaufwand(rf);
			// interest on 1000 at 7% on average; the spread comes from the random walk
			Assert.InRange(r.mw, 69, 71);
			// The expected spread, about 10, equals 1000 × 0.01.
			Assert.InRange(r.mabw, 8, 12);
		}
	
		[Fact]
		public void CorrelatedFactorsMoveTogether()
		{
			var corr = new Evdavik.Matrix.SparseMatrix();
			// The matrix is indexed by factor IDs. Only the pair Zins and Zins2 gets an entry.
			corr["Zins", "Zins2"] = 0.98;
			// A local function, so each RFEffect gets freshly built arguments.
			RFProcessArg[] Faktoren() => new[] { Faktor("Zins", 0.05, 0.01), Faktor("Zins2", 0.05, 0.01), Faktor("Marge", 0, 0, "Zins-Zins2") };
			// independent: the difference spreads by 1000 * 0.01 * sqrt(2) = 14; correlated by 0.98 only by 2.8
			Assert.InRange(Zinsaufwand(new RFEffect(Faktoren(), null, Years)).mabw, 12, 16);
			Assert.InRange(Zinsaufwand(new RFEffect(Faktoren(), corr, Years)).mabw, 2, 3.6);
		}

		[Fact]
		public void Arma21AppliesTheSecondMeanReversionTerm()
		{
			// Y(t) = Y(t-1) + a5 * (YBar(t-2) - Y(t-2)): 1 in years 0 and 1, 1 + (2 - 1) = 2 in year 2
			var rf = new RFEffect(new[] { Arma21("Marge", ("a1", 1), ("a5", 1)) }, null, Years);
			// 1000 × 2 = 2000.
			Assert.Equal(2000, Zinsaufwand(rf, 2).mw, 6);
		}

		[Fact]
		public void Arma21TargetPathTakesTheExponentTMinusT()
		{
			// Y(t) = YBar(t-1); YBar(t) = YBar(t-1) + (YBar(t-1))^(T-t) with T = 3: 2 + 2^3 = 10 in year 0, 10 + 10^2 = 110 in year 1
			var rf = new RFEffect(new[] { Arma21("Marge", ("a1", 1), ("a3", 1), ("ay", 1), ("T", 3)) }, null, Years);
			// 1000 × 110 = 110000.
			Assert.Equal(110000, Zinsaufwand(rf, 2).mw, 6);
		}

		[Fact]
		public void MetaRandomWalkAddsTheDrawnDriftEveryYear()
		{
			// Y(t) = a0 + Y(t-1) without noise, a0 drawn from a fixed distribution at 1%: 5% + 3 * 1% = 8% in year 2
			var chain = new RFProcessChain(new RFMetaRandomWalkDrift(), new RFNormal());
			chain.Add(new RFProcessDirect());
			chain.Add(new RFNoFormula());
			chain.Add(new RFLimitUnlimited());
			var param = new RFParameterSet();
			chain.Validate(param);
			param["sigma"] = 0.0;
			param["Y", -1, ParamType.Double] = 0.05;
			var reg = (Evdavik.Distribution.Distributions)Central.Instance.Get(Evdavik.Distribution.Sole.Distributions);
			// The same guarded registration as in the risk tests. The Cabinet below needs the fix
			// distribution.
			if (reg.GetSafe("fix") == null) reg.Register(new Evdavik.Distribution.Fix());
			param["a0", ParamType.Cabinet] = new Evdavik.Distribution.Cabinet { FixedValue = 0.01 };
			var rf = new RFEffect(new[] { new RFProcessArg("Marge", param, chain, -4, Years) }, null, Years);
			// 1000 × 0.08 = 80.
			Assert.Equal(80, Zinsaufwand(rf, 2).mw, 6);
		}

		/// <summary>
		/// Every Get returns the default and Member is empty, so RFDefinitions gets no data from
		/// the document.
		/// </summary>
		class EmptyDoc : Evdavik.Documents.IReadonlyDoc
		{
			public Evdavik.Collections.IReadonlyBunchOfThings<Evdavik.Documents.DocMbr, Evdavik.Documents.IDocumentMember> Member { get; } = new Evdavik.Algebra.Collections.BunchOfThings<Evdavik.Documents.DocMbr, Evdavik.Documents.IDocumentMember>();
			public T Get<T>(Key<Evdavik.Documents.DocMbr, T> member) => default(T);
			public T Get<T>(string name) => default(T);
			public T Get<T>(IDType<Evdavik.Documents.DocMbr> member) => default(T);
		}

		[Fact]
		public void PlanInputLineOfAFactorTakesItsMinimumAndMaximum()
		{
			// Sets the definitions directly, with bounds on the one factor.
			TSSetup.SysDefinitions = new Evdavik.TimeSeries.Data.RFSysDefinitions(new ITSDef[] { new RFDef { ID = "Zins", label = "Zins", MinValue = 0.01, MaxValue = 0.2 } });
			// With one definition and an empty document there is exactly one input line. Its
			// bounds can come only from the definition.
			var line = new RFDefinitions(new EmptyDoc()).RFInputLines().Single();
			Assert.Equal(0.01, line.MinValue);
			Assert.Equal(0.2, line.MaxValue);
		}

		[Fact]
		public void StoredYearlyListShorterThanTheYearsIsFilledUpToTheLastYear()
		{
			// a plain list of two years for Y, which the random walk starts in year -1
			var param = new RFParameterSet();
			// A stored list covering only years 0 and 1.
			param.SetList("Y", ParamType.Double, new System.Collections.Generic.List<double> { 1, 2 });
			new RFProcessChain(new RFRandomWalk(), new RFNormal()).Validate(param);
			// After Validate, year 1 keeps its 2. Year FormRFProcess.T - 1 reads 0, so the
			// filled-up tail holds zeros.
			Assert.Equal(2.0, (double)param["Y", 1, ParamType.Double]);
			Assert.Equal(0.0, (double)param["Y", FormRFProcess.T - 1, ParamType.Double]);
		}
	}
}
