using Evdavik.Aggr;
using Evdavik.Fluctuation;
using Evdavik.Sim;
using static Evdavik.Sim.Effect;
using System;

namespace norlebex.Sanierung.Kredite
{
	public class SaniSchwankungenComponent : SimComponent
	{
		//------------------------------------------------------------

		protected FluctuationSet m_set;

		protected SchwankungsRealisierungMitVarAnteilen m_var;
		protected FluctuationImpactEffect m_impact;
		//------------------------------------------------------------

		public override void CreateComponent(SimSetup setup)
		{
			setup.Context.Get<IRDoc>(Ctx.RDoc);
			// The fluctuation set SaniSchwankung must exist in the context, otherwise setup fails.
			m_set = setup.Context["SaniSchwankung"] as FluctuationSet
				?? throw new InvalidOperationException("Schwankungsset SaniSchwankung undefined");
			// the impact effect of this set (the FluctuationComponent only makes the one of PU)
			m_impact = new FluctuationImpactEffect(m_set);
		}

		//------------------------------------------------------------

		SaniSchwankungen pr;

		public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
		{
			IRDoc rdoc = setup.Context.Get<IRDoc>(Ctx.RDoc);
			ini.AddEffect(m_impact);

			// The realisation and effect are built once and the same instances are added for every
			// period; the draws only to the restructuring alternative (1), so they act there alone.
			if (m_var == null)
			{
				FluctuationImpactEffect cimp = ini.FindEffect<FluctuationImpactEffect>(x => x.SetName == "SaniSchwankung")
					?? throw new InvalidProgramException();
				m_var = new SchwankungsRealisierungMitVarAnteilen(m_set, cimp,
					new UserVarAnteile(Evdavik.Services._AggrServicesExtension.PlanParameter(rdoc.doc)));
			}

			if (pr == null)
				pr = new SaniSchwankungen(m_set, new SaniSchwankungenDoc(rdoc.doc), ini.FindEffect<FluctuationImpactEffect>(x => x.SetName == "SaniSchwankung"));
			if (ini.Alternative == 1)
				ini.AddEffect(pr);
			ini.AddEffect(m_var);
		} // CreateEffects
	} // SaniSchwankungenComponent
} // norlebex.Sanierung.Kredite
