/*
 * Adds plan-fluctuation effects to each analysis alternative of a simulation. CreateComponent must
 * run before CreateEffects: it fetches the planning-uncertainty FluctuationSet from the context
 * and sizes two per-alternative arrays by the affiliate count. CreateEffects then reads each
 * alternative's document from the context, builds that alternative's variance-share realisation
 * and fluctuation effect on first use, and adds both to the period. Because the arrays cache these
 * objects, later periods of the same alternative reuse the same instances. Alternatives whose
 * index is at or beyond the affiliate count get no effects.
 */
using norlebex.Jitter;
using Evdavik.Aggr;
// using Evdavik.Aggr.Plananpassungen;
using Evdavik.Documents;
using Evdavik.Fluctuation;
using Evdavik.Properties;
using Evdavik.Sim;
using System;
using System.Linq;

namespace norlebex.Holding
{
    public class PlanschwankungenComponent : SimComponent
    {
        protected bool m_mitkorrelation;
        protected FluctuationSet m_set;
        /// <summary>
        /// One slot per alternative, indexed by alternative number; filled lazily in CreateEffects.
        /// </summary>
        protected SchwankungsRealisierungMitVarAnteilen[] m_var;
        /// <summary>
        /// Fluctuation effect per alternative, cached the same way as m_var.
        /// </summary>
        SchwankungsEffect[] pr;

        public PlanschwankungenComponent(bool MitKorrelation)
        {
            m_mitkorrelation = MitKorrelation;
        }

        public override void CreateComponent(SimSetup setup)
        {
            // Throws at setup time if no planning-uncertainty set is registered, so CreateEffects
            // can rely on m_set.
            m_set = setup.Context.Get<FluctuationSet>(Ftx.Planungsunsicherheiten) ??
                throw new InvalidOperationException("Schwankungsset PU undefined");
            var nrAlternatives = setup.Context[Hld.Affiliates];
            // With 3 affiliates, alternatives 0 to 2 get slots; alternative 3 is turned away by
            // the check in CreateEffects.
            m_var = new SchwankungsRealisierungMitVarAnteilen[nrAlternatives];
            pr = new SchwankungsEffect[nrAlternatives];
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            var nrAlternatives = setup.Context[Hld.Affiliates];
            if (ini.Alternative >= nrAlternatives) // no analysis alternative, this is the RAM
                return;
            var doc = new RDoc(setup.Context[SimMaster.Document + ini.Alternative.ToString()] as IDocument);
            var planparameter = doc.planparameter;
            if (m_var[ini.Alternative] == null)
            {
                // The period must already carry a FluctuationImpactEffect; otherwise this throws.
                var impactEffect = ini.FindEffect<FluctuationImpactEffect>() ?? throw new InvalidOperationException();
                m_var[ini.Alternative] = new SchwankungsRealisierungMitVarAnteilen(m_set, impactEffect, new UserVarAnteile(planparameter), new Competence() { Alternative = ini.Alternative });
            }
            var dic_bounds = planparameter.Begrenzungen?.Begrenzungen?
                .Where(x => x.wert != 0)
                .ToDictionary(x => x.name, y => y.wert + 1);
            if (dic_bounds is { Count: 0 })
                dic_bounds = null;
            if (pr[ini.Alternative] == null)
            {
                // The suffix makes names distinct per alternative, e.g. "_Alt2" for alternative 2.
                pr[ini.Alternative] = new SchwankungsEffect(m_set,
                    new SchwankungenDocument(doc.doc), planparameter.Korrelation, $"_Alt{ini.Alternative}",
                    ini.FindEffect<FluctuationImpactEffect>());
            }
            // The fluctuation effect is added before the variance-share realisation on every
            // period.
            ini.AddEffect(pr[ini.Alternative]);
            ini.AddEffect(m_var[ini.Alternative]);

        }

    }
}
