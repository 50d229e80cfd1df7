/*
 * Builds the risk warehouse once per setup and attaches a risk catalog effect to each alternative
 * period. CreateComponent must run first, because CreateEffects reads RiskWarehouse and the
 * document it stores. The catalog is created on the first CreateEffects call and reused for every
 * later period. When insurance exists, a premium list is shared through the context key
 * RI.CtxPraemien.
 */
using Evdavik.Aggr;
using Evdavik.Sim;
using System.Collections.Generic;

namespace norlebex.Risiken
{
    /// <summary>
    /// RiskSimulatorComponent 
    /// </summary>
    public class RisikoSimulatorComponent : SimComponent
    {
        protected readonly bool m_MitFremdwaehrung;
        protected readonly IRiskConverter m_converter;
        public EffectRisikokatalog risikokatalog { get; set; }
        public RiskWarehouse RiskWarehouse { get; protected set; }
        private RisikoDocument rdoc;

        public RisikoSimulatorComponent(bool MitFremdwaehrung, IRiskConverter converter)
        {
            m_MitFremdwaehrung = MitFremdwaehrung;
            m_converter = converter;
        }

        protected virtual RisikoDocument RisikoDocument(SimSetup setup, int alternative)
        {
            // Erzeugung des RisikoInventars ... rdoc
            var ret = new RisikoDocument(setup.Context.Get<Evdavik.Documents.IDocument>(Ctx.Document));

            // Reuses a premium list already published in the context, so repeated setups share one
            // list.
            var rv = setup.Context.Get<List<double>>(RI.CtxPraemien);
            if (rv != null)
            {
                ret.praemien = rv;
            }
            return ret;
        }

        /// <summary>
        /// Returns the document from CreateComponent for every alternative; subclasses can override
        /// this.
        /// </summary>
        protected virtual RisikoDocument docs(int alternative)
        {
            return rdoc;
        }

        // [Aggregation Risks]
        public override void CreateComponent(SimSetup setup)
        {
            rdoc = RisikoDocument(setup, 0);
            // Erzeuge aus den konvertieren Risiken das Lager
            RiskWarehouse = new RiskWarehouse(rdoc.Initialize(m_converter), m_converter);
            // Foreign-currency risks are added only when the constructor flag is set.
            if (m_MitFremdwaehrung)
                RiskWarehouse.AddRange(rdoc.Fremdwaehrung());
        }

        // [Effekt am Risiko plus Aggregation]
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            RisikoDocument rdoc = docs(ini.Alternative);
            if (rdoc == null)
                return;
            
            // Es müssen zu Beginn die initialen Risiken vorhanden sein
            if (!RiskWarehouse.IsEmpty)
            {
                // Built only on the first call; later periods reuse the same catalog instance.
                if (risikokatalog == null)
                {
                    if (rdoc.Versicherungen == null)
                        risikokatalog = new EffectRisikokatalog(RiskWarehouse, setup.MaxPeriods);
                    else
                    {
                        if (rdoc.praemien == null)
                        {
                            rdoc.praemien = new List<double>();
                            // Publishing the new list lets later RisikoDocument calls pick it up
                            // through the context.
                            setup.Context.Set<List<double>>(RI.CtxPraemien, rdoc.praemien);
                        }
                        if (rdoc.RVV == null)
                        {
                            risikokatalog = new EffectRisikokatalog(RiskWarehouse, setup.MaxPeriods);
                            // At period 0 a premium of 0 is recorded.
                            if (ini.Period == 0) rdoc.praemien.Add(0);
                        }
                        else
                        {
                            // Alternative 0 with no instrument mix means contracts are selected by
                            // MMix.FromIndex(0).
                            var rnv = new RisikenNachVersicherungen(rdoc.RVV, rdoc.Versicherungen, 0, null);
                            risikokatalog = new EffectRisikokatalogVersicherungen(RiskWarehouse, setup.MaxPeriods, rnv, -1);
                            if (ini.Period == 0)
                                rdoc.praemien.Add(0);
                        }
                    }
                }
                // The catalog is added before EffectAdd, so each period gets both effects in this
                // order.
                ini.AddEffect(risikokatalog);
                ini.AddEffect(new EffectAdd());
            }
        }
    }
}
