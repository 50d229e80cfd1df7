/*
 * Wires the document's Jitter settings into a simulation. CreateComponent reads the Jitter member
 * and builds a JitterEffect from its factors and correlation. CreateEffects depends on that
 * earlier call. It adds the effect to the period and hands each target's impact to the
 * FluctuationImpactEffect whose set name equals the one given to the constructor.
 */
using System;
using Evdavik.Fluctuation;
using Evdavik.Sim;
using Evdavik.Aggr;

namespace norlebex.Jitter
{
	public class JitterComponent : SimComponent
	{
		protected readonly int m_years;
		private readonly string m_setname;
		private JitterEffect m_effect;

		public JitterComponent(int years, string setname)
		{
			m_years = years;
			m_setname = setname;
		}

		public override void CreateComponent(SimSetup setup)
		{
			Jitter js = setup.Context.Get<Evdavik.Documents.IDocument>(Ctx.Document)?.Get(JitterExtension.JITTER);
			if (js?.Faktoren != null)
				m_effect = new JitterEffect(js.Faktoren, js.Korrelation);
		}

		public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
		{
			if (m_effect != null)
			{
				Jitter js = setup.Context.Get<Evdavik.Documents.IDocument>(Ctx.Document)?.Get(JitterExtension.JITTER);

				ini.AddEffect(m_effect);

				// If no FluctuationImpactEffect with this set name exists in the period, this
				// throws rather than dropping the impacts.
				FluctuationImpactEffect sfle = ini.FindEffect<FluctuationImpactEffect>(x => x.SetName == m_setname) ??
					throw new InvalidOperationException("FluctuationImpactEffect not found");

				if (js.Wirkungen != null && js.Faktoren != null)
					foreach (var wr in js.Wirkungen)
					{
						FluctuationImpact fi = wr.SimWirkung1;
						if (fi != null)
							sfle.AddImpact(fi);
					}
			}
		}
	}
}
