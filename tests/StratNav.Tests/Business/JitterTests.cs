/*
 * Runs a small revenue simulation to check that a jitter document changes "Umsatz" through each
 * effect's elasticity. Document builds the jitter settings: one uncertainty factor "Markt" whose
 * picked normal distribution has its expected value set to the rate, and one effect per tuple for
 * a given mix. Revenue starts from a plan of 1000 and registers the fluctuation set "PU" with the
 * single fluctuation "Markt" on "Umsatz". It adds the fluctuation, jitter and revenue components
 * in that order, runs the simulation and returns the mean of "Umsatz". The test revenue effect
 * multiplies "Umsatz" by the "Markt" factor, which it reads from the FluctuationImpactEffect the
 * revenue component looks up.
 */
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.Distribution;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Fluctuation;
using Evdavik.Properties;
using Evdavik.Sim;
using norlebex.Jitter;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Jitter (050): an uncertainty factor of the document changes the revenue through its elasticity, in the mixes set.</summary>
	public class JitterTests
	{
		/// <summary>
		/// Rank is set to 300 in the constructor. Fluctuation must be assigned before
		/// CreateStagedAction runs, because the action reads the factor from it;
		/// RevenueComponent.CreateEffects assigns it.
		/// </summary>
		class RevenueEffect : Effect
		{
			public FluctuationImpactEffect Fluctuation;
			public RevenueEffect() { Rank = 300; }
			/// <summary>
			/// Declares write access to "Umsatz", which the action overwrites in each period.
			/// </summary>
			public override void Claim(EffectedPositions ep) => ep.Add("Umsatz", op.Write);
			/// <summary>
			/// An action is created only for the regular stage; every other stage gets null, so the
			/// effect does nothing there.
			/// </summary>
			public override IAction CreateStagedAction(ActionCreateParam param)
				=> param.stage == StageID.regular ? new RevenueAction(Fluctuation, param.CreateCompetence()) : null;

			class RevenueAction : IAction
			{
				readonly FluctuationImpactEffect m_fie;
				/// <summary>
				/// Stays unset until Initialize runs, so Action depends on Initialize having been
				/// called first.
				/// </summary>
				IReadOnlyAccessor<double> m_factor;
				public RevenueAction(FluctuationImpactEffect fie, ICompetence c) { m_fie = fie; Competence = c; }
				public ICompetence Competence { get; }
				/// <summary>
				/// Resolves the accessor for fluctuation "Markt" against the simulation template
				/// once, so Action only has to index it by period.
				/// </summary>
				public void Initialize(ActionParameter param) => m_factor = m_fie.ReadOnlyAccessorOf(param.SimTemplate, StringID<Fluct>.Create("Markt").ID);
				/// <summary>
				/// Scales the period's revenue in place. With a factor of 1.2, the plan's 1000
				/// becomes the 1200 the first test expects.
				/// </summary>
				public void Action(ActionParameter param) => param.simperiod["Umsatz"] = param.simperiod["Umsatz"] * m_factor[param.simperiod];
			}
		}

		class RevenueComponent : SimComponent
		{
			/// <summary>
			/// The component keeps a single effect instance, and CreateEffects re-points its
			/// Fluctuation each time it is called.
			/// </summary>
			readonly RevenueEffect m_effect = new RevenueEffect();
			public override void CreateComponent(SimSetup setup) { }
			public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
			{
				// Looks up the impact effect already present in the alternative period. In
				// Revenue, the FluctuationComponent is added before this component.
				m_effect.Fluctuation = ini.FindEffect<FluctuationImpactEffect>();
				ini.AddEffect(m_effect);
				ini.AddResult(new AllResultsUncompiled(ini.Competence));
			}
		}

		class ModelFrame : SimulationFrame
		{
			public override bool CreateResults(SimulationContext context, AlternativePeriod ini)
			{
				// Requests standard deviation and quantiles for "Umsatz", in addition to the mean
				// that Revenue reads back.
				ini.ResultInitializer.AddResult(new ResultRequest("Umsatz", ini) { Field = { Results = ResultType.StdAbw | ResultType.Quantile } });
				return true;
			}
		}

		/// <summary>A document with the jitter settings: factor "Markt" (fixed at the rate) acting on the fluctuation "Markt" by the given effects.</summary>
		static IDocument Document(double rate, params (RFElastStyle style, double elasticity, Mix mix)[] effects)
		{
			// The distribution registry lives in the shared Central instance, so "normal" is
			// registered only if an earlier run has not done so.
			var reg = (Distributions)Central.Instance.Get(Evdavik.Distribution.Sole.Distributions);
			if (reg.GetSafe("normal") == null) reg.Register(new Normalverteilung());
			// The factor uses the normal distribution with its expected value ew set to the rate.
			var markt = new Cabinet { Picked = "normal" };
			((IllustrateNormal)markt.PickedIllustration).ew = rate;

			// Each tuple becomes one effect on fluctuation "Markt", limited to its mix and
			// carrying one elasticity of the given style and parameter on factor "Markt".
			var wirkungen = effects.Select(e =>
			{
				var w = new RFWirkung { Target = StringID<Fluct>.Create("Markt"), Mixe = e.mix };
				w.Elasticities.Add(new RFElast { Risikofaktor = "Markt", ElastStyle = e.style, Param = e.elasticity });
				return w;
			}).ToArray();

			var t = new DocTemplate();
			// The extension is registered on the template before the document is created, and the
			// JITTER key belongs to it.
			t.RegisterExtension(new JitterExtension());
			var doc = new XMLBasedDocument(t);
			doc[JitterExtension.JITTER] = new Jitter { Faktoren = new[] { new Uncertainty { Name = "Markt", Def = markt } }, Wirkungen = wirkungen };
			return doc;
		}

		static double Revenue(IDocument doc)
		{
			// Resets the random seed on every call, so each Revenue run draws the same numbers.
			Central.Instance.Get(Randomizer.Key).Seed = "4711";
			var t = new PropertyTemplate<PropertyProvider>("Plan");
			t.AddValues(new PropertyValueTemplate[] { new PropertyDataTemplate<double>("Umsatz") });
			t.Initialize();
			var plan = t.CreateProvider(true);
			// The starting revenue, 1000, that every expected value in the tests scales.
			plan["Umsatz"] = 1000;

			var setup = new SimSetup(200, 1, Evdavik.DropZone.SimOptions.none, new RequestedNiveaus(new[] { 0.95 }), new ModelFrame());
			setup.SetTemplate(t, t);
			setup.PrevPeriods = new[] { plan };
			setup.AddAlternative(1, new[] { plan });
			setup.Context.Set(Ctx.Document, doc);
			var markt = StringID<Fluct>.Create("Markt");
			// The set name "PU" given here is the name that the JitterComponent below is created
			// with.
			setup.Context.Set(Ftx.Planungsunsicherheiten, new FluctuationSet("PU",
				new IFluctuation[] { new SimpleFluctuation(markt, new IInfluence[] { new SingleInfluence(GenericPosition.Create("Umsatz")) }) }));
			setup.AddComponent(new FluctuationComponent { name = "Fluctuation" });
			setup.AddComponent(new JitterComponent(1, "PU") { name = "Jitter" });
			setup.AddComponent(new RevenueComponent { name = "Umsatz" });
			// Builds the components only after all three have been added.
			setup.CreateComponents();

			var sim = new SimBase2(setup) { Problems = new Problems() };
			sim.Start();
			sim.run();
			// Returns the mean (mw) of the simulated "Umsatz" results.
			return sim.Ergebnisse.Result["Umsatz"].mw;
		}

		/// <summary>
		/// The same elasticity of 2 gives 1200 with the constant style at rate 0.1, and 1210 with
		/// the cumulative style at rate 1.1. Both are checked to six decimals.
		/// </summary>
		[Fact]
		public void UncertaintyFactorChangesRevenueAsItsElasticitySays()
		{
			// the arrow editor's "Multiplikativ": 1000 * (1 + 0.1 * 2)
			Assert.Equal(1200, Revenue(Document(0.1, (RFElastStyle.Constant, 2, Mix.Mix31))), 6);
			// its "Exponentiell": 1000 * 1.1^2
			Assert.Equal(1210, Revenue(Document(1.1, (RFElastStyle.Cumulative, 2, Mix.Mix31))), 6);
		}

		/// <summary>
		/// If the Mix1 effect with elasticity 2 were applied as well, the result would differ from
		/// the 1100 that mix 0's effect alone gives.
		/// </summary>
		[Fact]
		public void OnlyTheEffectsOfTheAlternativesMixApply()
		{
			// the only alternative is mix 0: the effect for mix 1 is left out, 1000 * (1 + 0.1 * 1)
			Assert.Equal(1100, Revenue(Document(0.1, (RFElastStyle.Diff, 1, Mix.Mix0), (RFElastStyle.Diff, 2, Mix.Mix1))), 6);
		}
	}
}
