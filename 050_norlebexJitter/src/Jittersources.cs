/*
 * Holds two jitter-source building blocks. The provider uses the elasticity style and one fixed
 * plan assumption to pick which source to create for the named factor, and it turns degenerate
 * plan values into constant sources. The position source wraps another destiny source and scales
 * its rate each period by a value read from the simulation template.
 */
using System;
using System.CodeDom.Compiler;
using Evdavik.Destiny;
using Evdavik.Distribution;
using Evdavik.Fluctuation;
using Evdavik.Properties;
using Evdavik.Sim;

using CCInfo = System.Func<int, double>;

namespace norlebex.Jitter
{
	public class JitterSourceProviderMitPlanannhmen : IJitterSourceProvider
	{
        public string Risikofaktor { get; }
        public double Param { get; }
        public RFElastStyle ElastStyle { get; }
        public double PlanAnnahme { get; }

		public JitterSourceProviderMitPlanannhmen(string rf, RFElastStyle elast, double param, double planAnnahme)
        {
			Risikofaktor = rf;
            ElastStyle = elast;
            PlanAnnahme = planAnnahme;
            Param = param;
        }

        public override string ToString() => $"RFSimElast2 {Risikofaktor} Plan={PlanAnnahme} ElastStyle={ElastStyle} Param={Param}";

        public IJitterSource CreateJitterSource(ICompetence competence)
        {
            switch (ElastStyle)
            {
                case RFElastStyle.Diff:
                    {
                        // With Diff, a plan assumption of 0 gives a constant 0 source and 1 gets
                        // the dedicated SimRFWirkungDiff1 type. Any other value goes to the
                        // general SimRFWirkungDiff.
                        if (PlanAnnahme == 0.0d)
                            return new JitterConstantSource(Risikofaktor, 0.0d);
                        if (PlanAnnahme == 1.0d)
                            return new SimRFWirkungDiff1(Risikofaktor, competence);
                        return new SimRFWirkungDiff(Risikofaktor, PlanAnnahme, competence);
                    }
                case RFElastStyle.Quot:
                    // -100% ist eigentlich sinnlos, geht aber
                    {
                        // With Quot, a plan assumption of -1 gives a constant rate of 1 and 0 gets
                        // the SimRFWirkungQuot0 type. Other values go to the general
                        // SimRFWirkungQuot.
                        if (PlanAnnahme == -1.0d)
                            return new JitterConstantSource(Risikofaktor, 1.0d);
                        if (PlanAnnahme == 0.0d)
                            return new SimRFWirkungQuot0(Risikofaktor, competence);
                        return new SimRFWirkungQuot(Risikofaktor, PlanAnnahme, competence);
                    }
                default:
                    throw new NotSupportedException();
            }
        }
    }

	public class JitterPositionSource : JitterDestinySource
	{
		private JitterDestinySource m_inner;
		private string m_position;
		private IPropertyAccessor<double> m_bezugsgroesse;

		public JitterPositionSource(JitterDestinySource inner, string position, ICompetence competence) : base(null, competence)
		{
			m_inner = inner;
			m_position = position;
		}

		/// <summary>
		/// The inner source is initialized first, and the accessor for the position is resolved
		/// only here, so Action needs Initialize to have run.
		/// </summary>
		public override void Initialize(ActionParameter param)
		{
			m_inner.Initialize(param);
			m_bezugsgroesse = param.SimTemplate.SafeAccessorOf<double>(m_position);
		}

		public override void Action(ActionParameter param)
		{
			m_inner.Action(param);
			// The rate is the inner rate times the position's value for the current period, e.g.
			// an inner rate of 0.02 and a value of 500 give 10.
			m_rate = m_inner.Rate * m_bezugsgroesse[param.simperiod];
		}

		public override string ToCodeString()
		{
			throw new NotSupportedException();
		}
	}
}
