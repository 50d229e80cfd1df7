/*
 * Computes interest income on liquid funds for each simulated period. Initialize must run before
 * Action, because Action reads and writes through the accessors that Initialize resolves.
 */
using System;
using Evdavik.Properties;
using Evdavik.Sim;

namespace norlebex.Risikofaktor
{
	/// <summary>
	/// Interest income on liquid funds: zinsertrag := zinssatz(period) * (liquide Mittel - min(0, Bankverbindlichkeiten)).
	/// </summary>
	public class LiMiZinsertragAction : IAction
	{
		protected readonly Evdavik.TimeSeries.IRisikofaktor m_zinssatz;
		protected readonly LiMiZinsertragJARelation m_relation;
		protected readonly Competence m_competence;
		protected IPropertyAccessor<double> i_zinsertrag, i_lqMittel, i_vBanken;

		public LiMiZinsertragAction(int thread, LiMiZinsertragJARelation relation, Evdavik.TimeSeries.IRisikofaktor zinssatz)
		{
			m_relation = relation ?? throw new ArgumentNullException(nameof(relation));
			m_zinssatz = zinssatz ?? throw new ArgumentNullException(nameof(zinssatz));
			m_competence = new Competence() { thread = thread };
		}

		public ICompetence Competence => m_competence;

		public virtual void Action(ActionParameter param)
		{
			// Only negative bank liabilities, a credit balance, add to the funds. With rate 0.02
			// and funds 100, liabilities of -50 give 0.02*150=3, while liabilities of 30 give
			// 0.02*100=2.
			param.simperiod[i_zinsertrag] = m_zinssatz[param.Period] * (param.simperiod[i_lqMittel] - Math.Min(0.0, param.simperiod[i_vBanken]));
		}

		public void Initialize(ActionParameter param)
		{
			i_zinsertrag = param.SimTemplate.SafeWriteableAccessorOf<double>(m_relation.zinsertrag);
			i_lqMittel = param.SimTemplate.SafeAccessorOf<double>(m_relation.Limi);
			i_vBanken = param.SimTemplate.SafeAccessorOf<double>(m_relation.verbindlichkeiten);
		}
	}
}
