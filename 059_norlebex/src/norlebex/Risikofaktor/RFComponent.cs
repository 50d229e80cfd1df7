/*
 * Simulation component that builds one RFEffect from the document's current risk-factor scenario
 * and wires it into the simulation. CreateComponent creates that effect, publishes it in the setup
 * context as the threaded factor inventory, and stores the generated risk-factor code text.
 * CreateEffects then adds the same effect to each alternative period it is called for and writes
 * the plan assumptions into the matching "Plan_" positions. Only in the first period of
 * alternative 0 does it attach risk-factor impacts to the planning-uncertainty fluctuation set.
 * Periods of alternative 0 also receive a DestinyEffect of rank 0.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Fluctuation;
using Evdavik.Sim;
using Evdavik.TimeSeries;
using Evdavik.Matrix;
using Evdavik.Services;

namespace norlebex.Risikofaktor
{
    using norlebex.Jitter;
    using teldarel.data;

    public class RFComponent : SimComponent
    {
        /// <summary>
        /// Simulation horizon in years, handed to every process argument and to the RFEffect.
        /// </summary>
        protected readonly int m_years;
        protected FluctuationSet m_set;
        protected RFEffect m_effect;
        protected InfluationSetReset m_reset;

        public RFComponent(int years)
        {
            m_years = years;
        }

        public override void CreateComponent(SimSetup setup)
        {
            var document = setup.Context.Get<IDocument>(Ctx.Document);

            Faktoreninventar fi = document.RisikofaktorenInventar();
            m_effect = SimRisikoFaktoren(fi);

            // The effect is stored under RF.TFI so other components can read the factor inventory
            // through it. CreateEffects depends on m_effect having been set here.
            setup.Context.Set(RF.TFI, (IThreadedFaktoreninventar)m_effect);

            // Construct the RF-code for the documenter in the state of simulation start ...
            var defs = fi.NonDisabledFaktorDefinitions(TSSetup.Definitions.All);
            // The time series are sorted with OrderbyDependency and then mapped back to their
            // definitions by id, so the generated code follows that order.
            var riskascode = (defs.Select(x => x.TimeSeries)).OrderbyDependency().Select(x => defs[x.id]);
            var code = RFCode.CreateRFCode(new Assortment(riskascode), setup.MaxPeriods);
            setup.Context.Set(RF.Code, string.Join("\n", code));
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            var document = setup.Context.Get<IDocument>(Ctx.Document);
            Faktoreninventar fi = document.RisikofaktorenInventar();
            var rfplanning = document.RFPlanannahmen();
            // The default of 1 is set before any of the year/factor lookups below read from this
            // table.
            rfplanning.DefaultValue = 1;
            var proj = document.PlanJahresabschluesse();
            // The period is clamped to the last plan statement; with 3 statements and period 5,
            // proj[2] is used. The key is the statement date in invariant format, the same form
            // used for the per-year values below.
            var planjahr = proj[Math.Min(ini.Period, proj.Length - 1)].stichtag.ToString(DateTimeFormatInfo.InvariantInfo);

            foreach (var rf in fi.CurrentSzenario.faktoren)
            {
                var pp = setup.Alternative[ini.Alternative].PlanPeriods[ini.Period];
                // Factors without a "Plan_" position in this period's template are skipped.
                var a = pp.Template.AccessorOf<double>("Plan_" + rf.id);
                if (a != null)
                {
                    a[pp] = rfplanning[planjahr, rf.id];
                }
            }

            ini.AddEffect(m_effect);

            if (ini.Period == 0 && ini.Alternative == 0)
            {
                var values = new Dictionary<string, double[]>();
                if (fi.Wirkungen != null)
                {
                    foreach (var x in fi.Wirkungen)
                    {
                        foreach (var e in x.Elasticities)
                        {
                            if (!values.ContainsKey(e.Risikofaktor))
                            {
                                // For each factor named in any elasticity, this builds one plan
                                // value per plan statement, ordered by statement. A factor is
                                // computed once, even if several Wirkungen reference it.
                                values[e.Risikofaktor] = Enumerable.Range(0, proj.Length).Select(i => proj[i].stichtag.ToString(DateTimeFormatInfo.InvariantInfo)).Select(id => rfplanning[id, e.Risikofaktor]).ToArray();
                            }
                        }
                    }
                }

                // The planning-uncertainty fluctuation effect must already be on this period, or
                // setup fails here.
                var fluctuationset = ini.FindEffect<FluctuationImpactEffect>(x => x.SetName == Ftx.Planungsunsicherheiten.Name) ?? throw new InvalidOperationException("FluctuationImpactEffect not found");

                if (fi.Wirkungen != null)
                {
                    // Wirkungen without a Target are skipped, and a null result from SimWirkung2
                    // adds no impact.
                    foreach (RFWirkung w in fi.Wirkungen.Where(x => x.Target != null))
                    {
                        var impact = w.SimWirkung2(values);

                        if (impact != null)
                        {
                            fluctuationset.AddImpact(impact);
                        }
                    }
                }
            }

            if (ini.Alternative == 0)
            {
                ini.AddEffect(new DestinyEffect
                {
                    Rank = 0
                });
            }
        }

        /// <summary>
        /// Creates the scenario's missing random series, then builds one process argument per
        /// factor in OrderbyDependency order. Together with the correlations, these form the
        /// effect.
        /// </summary>
        protected RFEffect SimRisikoFaktoren(Faktoreninventar faktoreninventar)
        {
            RFSzenario szenario = faktoreninventar.CurrentSzenario;

            // Ensures that the unique distmarker and annual random series are created for each defined Risk Variable
            szenario.EnsureCreation(RFSetup.CurrentDefinitions.All);

            // Set up RF Infos:
            var faktoren = szenario.faktoren.OrderbyDependency().ToArray();

            RFProcessArg[] infos = new RFProcessArg[faktoren.Length];
            for (int i = 0; i < faktoren.Length; i++)
            {
                var f = faktoren[i];
                infos[i] = new RFProcessArg(f.id, f.Parameter, f.Chain, -4, m_years);
            }

            return new RFEffect(infos, faktoreninventar.korrelationen, m_years);
        }
    }
}
