using System.Linq;
using Evdavik.Properties;
using Evdavik.Sim;
using teldarel.data;

namespace norlebex.FinanzNav
{
	/// <summary>
	/// Carries the previous year forward: every double data member the simulated year leaves at 0
	/// takes the previous year's value (the last actual statement for the first simulated year).
	/// </summary>
	public class EffectCopyVorjahr : Effect
	{
		private readonly Jahresabschluss m_letzter;

		public EffectCopyVorjahr(Jahresabschluss letzter) { m_letzter = letzter; }

		public override IAction CreateStagedAction(ActionCreateParam param)
			=> param.stage == StageID.regular ? new CopyAction(this, param.CreateCompetence(), param.period) : null;

		private void Copy(PropertyProvider vorjahr, PropertyProvider jahr)
		{
			if (vorjahr == null || jahr == null || jahr.Template == null) return;
			foreach (var t in jahr.Template.GetTemplates().OfType<PropertyDataTemplate<double>>())
				if (jahr[t.Name] == 0) jahr[t.Name] = vorjahr[t.Name];
		}

		private sealed class CopyAction : IAction
		{
			private readonly EffectCopyVorjahr m_effect;
			private readonly Competence m_competence;
			private readonly int m_period;
			public CopyAction(EffectCopyVorjahr e, Competence c, int period) { m_effect = e; m_competence = c; m_period = period; }
			ICompetence IAction.Competence => m_competence;
			void IAction.Action(ActionParameter param)
			{
				PropertyProvider vorjahr = m_period > 0 && param.alt != null ? param.alt.simperiods[m_period - 1] : m_effect.m_letzter;
				m_effect.Copy(vorjahr, param.simperiod);
			}
			void IAction.Initialize(ActionParameter param) { }
		}
	}
}
