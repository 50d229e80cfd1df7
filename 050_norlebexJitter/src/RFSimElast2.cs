/*
 * Works like the single-plan provider, except that the plan assumption varies by period. The
 * source is chosen from the value for the competence's period, and the impact then checks that the
 * source type fits the style. Plan values of 0 for Diff and -1 for Quot become constant sources.
 * The impact for a constant source is null when its rate is 0 under Diff or -1 under Quot.
 */
using Evdavik.Fluctuation;
using Evdavik.Sim;
using System;
using System.Diagnostics;

namespace norlebex.Jitter
{
    [DebuggerDisplay("RFSimElast2 {Risikofaktor}")]
    public class RFSimElast2: IElast, IJitterSourceProvider
    {
        public string Risikofaktor { get; }
        public double Param { get; }
        public RFElastStyle ElastStyle { get; }

        public double[] PlanAnnahmePerPeriod { get; }

        public RFSimElast2(string rf, RFElastStyle elast, double param, double[] planAnnahmePerPeriod)
        {
            Risikofaktor = rf;
            ElastStyle = elast;
            Param = param;
            // A null array is rejected here. An empty array passes, but then ToString and
            // CreateJitterSource throw an index exception when they read it.
            PlanAnnahmePerPeriod = planAnnahmePerPeriod ?? throw new ArgumentNullException();
        }

        public IJitterSourceProvider SourceProvider => this;
		
        public override string ToString() => $"RFSimElast2 {Risikofaktor} Plan[0]={PlanAnnahmePerPeriod[0]} ElastStyle={ElastStyle} Param={Param}";

        public IJitterSource CreateJitterSource(ICompetence competence)
        {
            // Only period-specific competences are accepted, because the plan value is picked by
            // period.
            if (!SCompetence.PeriodSpecific(competence))
                throw new InvalidOperationException();
            // Periods beyond the array reuse its last value, e.g. with 3 values, period 5 reads
            // index min(5, 2) = 2.
            double planAnnahme = PlanAnnahmePerPeriod[Math.Min(competence.Period, PlanAnnahmePerPeriod.Length-1)];

			switch (ElastStyle)
            {
                case RFElastStyle.Diff:
                    {
                        // With Diff, plan 0 gives a constant 0 source and 1 gives
                        // SimRFWirkungDiff1. Any other value gives SimRFWirkungDiff carrying that
                        // value.
                        if (planAnnahme == 0.0d)
                            return new JitterConstantSource(Risikofaktor, 0.0d);
                        if (planAnnahme == 1.0d)
                            return new SimRFWirkungDiff1(Risikofaktor, competence);
                        return new SimRFWirkungDiff(Risikofaktor, planAnnahme, competence);
                    }
                case RFElastStyle.Quot:
                    // -100% ist eigentlich sinnlos, geht aber
                    {
                        // With Quot, plan -1 gives a constant source of rate 1 and 0 gives
                        // SimRFWirkungQuot0. Other values give SimRFWirkungQuot carrying the
                        // value.
                        if (planAnnahme == -1.0d)
                            return new JitterConstantSource(Risikofaktor, 1.0d);
                        if (planAnnahme == 0.0d)
                            return new SimRFWirkungQuot0(Risikofaktor, competence);
                        return new SimRFWirkungQuot(Risikofaktor, planAnnahme, competence);
                    }
                default:
                    throw new InvalidOperationException();
            }
        }

        private ElasticityImpact MulSource(IJitterSource srf)
        {
            if (srf is JitterConstantSource rfs)
                return rfs.Rate == 0.0d ? null : new ElasticityConstantImpactAdd(rfs, Param);
            return Param == 1.0 ? new ElasticityImpactAdd1(srf) : new ElasticityImpactAdd(srf, Param);
        }

        private ElasticityImpact ExpSource(IJitterSource srf)
        {
            if (srf is JitterConstantSource rfs)
                return rfs.Rate == -1.0d ? null : new ElasticityConstantImpactMul(rfs, Param);
            return Param == 1.0 ? new ElasticityImpactMul1(srf) : new ElasticityImpactMul(srf, Param);
        }

        public ElasticityImpact CreateElasticityImpact(IJitterSource srf)
        {
            // A zero Param means no impact at all, whatever the source is.
            if (Param == 0.0d)
                return null;

            switch (ElastStyle)
            {
                case RFElastStyle.Diff:
                    {
						if (srf is JitterConstantSource rfs)
							return rfs.Rate == 0.0d ? null : new ElasticityConstantImpactAdd(rfs, Param);
						// A non-constant Diff source must be a SimRFWirkungDiff1 or a type derived
						// from it. Any other type throws InvalidProgramException naming the type.
						if (srf is SimRFWirkungDiff1)
                        {
                            if (Param == 1.0d)
                                return new ElasticityImpactAdd1(srf);
                            return new ElasticityImpactAdd(srf, Param);
                        }
                        throw new InvalidProgramException($"Type of SimRFWirkung on Multiplikation is {srf.GetType().Name}");
                    }
                case RFElastStyle.Quot:
                    {
						if (srf is JitterConstantSource rfs)
							return rfs.Rate == -1.0d ? null : new ElasticityConstantImpactMul(rfs, Param);
						// Both quotient source types are accepted here. A Param of 1 picks the
						// unscaled ElasticityImpactMul1 and other values pick ElasticityImpactMul.
						if (srf is SimRFWirkungQuot || srf is SimRFWirkungQuot0)
                        {
                            if (Param == 1.0)
                                return new ElasticityImpactMul1(srf);
                            return new ElasticityImpactMul(srf, Param);
                        }
                        throw new InvalidProgramException("Type of SimRFWirkung on Exponentiation is " + srf.GetType().Name);
                    }
                default:
                    throw new InvalidProgramException();
            }
        }
    }
}
