// using norlebex.uprofil.data;
using Evdavik.Sim;
using System.Linq;
namespace norlebex.Risiken
{
    public class EffectRisikokatalogVersicherungen : EffectRisikokatalog
    {
        /// <summary>
        /// Supplies each simulation thread with its own drawn set of insurances and an applicator
        /// per risk.
        /// </summary>
        protected readonly RisikenNachVersicherungen m_rnv;

        public EffectRisikokatalogVersicherungen(RiskWarehouse warehouse, int maxyears, RisikenNachVersicherungen rnv, int alternative) : 
            base(warehouse, maxyears) 
        {
            this.m_rnv = rnv;
        }

        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            if (param.stage != StageID.aborted)
            {
                Competence c = param.CreateCompetence();
                // The insurance draw belongs to the thread; when that draw has no insurances, the
                // plain catalog action without insurance is built instead.
                RisikenNachVersicherungen.RisikoMitVersicherung rnv = this.m_rnv.SimVersicherungen(param.thread);
                if (rnv.Versicherungen == null)
                {
                    return base.CreateStagedAction(param);
                }
                // Each impact of this period and alternative gets the applicator for its own risk;
                // ToList fixes the sequence so Any and the action see the same impacts.
                var impacts = (from x in this.m_warehouse.Impacts(param.period, param.alternative) select x.CreateImpact(c, rnv.Applicator(x.Risiko))).ToList<Impact>();
                if (impacts.Any())
                {
                    return new RisikokatalogActionMitVersicherung(impacts, rnv.Versicherungen, c);
                }
            }
            // An aborted stage or an empty impact list yields no action at all.
            return null;
        }
    }
}
