/*
 * An elasticity that serves as its own source provider. For a non-zero Param it creates a plain
 * destiny source for its factor, then turns the source into an additive (Diff) or multiplicative
 * (Quot) impact scaled by Param. A Param of 0 yields neither a source nor an impact, so both calls
 * return null.
 */
using System;
using System.Diagnostics;
using Evdavik.Fluctuation;
using Evdavik.Sim;

namespace norlebex.Jitter
{
	[DebuggerDisplay("RFSimElast1 {Risikofaktor}")]
	public class RFSimElast1: IElast, IJitterSourceProvider
	{
		public string Risikofaktor { get; }
		public double Param { get; }
		public RFElastStyle ElastStyle { get; }

		public RFSimElast1(string rf, RFElastStyle elast, double param)
		{
			Risikofaktor = rf;
			ElastStyle = elast;
			Param = param;
		}

		public IJitterSourceProvider SourceProvider => this;

		public override string ToString() => $"RFSimElast1 {Risikofaktor} ElastStyle={ElastStyle} Param={Param}";

		public IJitterSource CreateJitterSource(ICompetence competence)
		{
			if (Param == 0d)
				return null;
			return new JitterDestinySource(Risikofaktor, competence);
		}

		public ElasticityImpact CreateElasticityImpact(IJitterSource srf)
		{
			if (Param == 0d)
				return null;

			switch (ElastStyle)
			{
				case RFElastStyle.Diff:
					{
						// A constant source gets a constant additive impact. Otherwise a Param of
						// 1 uses the unscaled ElasticityImpactAdd1 and any other value uses
						// ElasticityImpactAdd.
						if (srf is JitterConstantSource rfs)
							return new ElasticityConstantImpactAdd(rfs, Param);

						if (Param == 1d)
							return new ElasticityImpactAdd1(srf);
						return new ElasticityImpactAdd(srf, Param);
					}
                case RFElastStyle.Quot:
                    {
						if (Param == 0d)
							return new ElasticityConstantImpactMul(1d);

						// Mirrors the Diff branch with multiplicative impact types.
						if (srf is JitterConstantSource rfs)
                            return new ElasticityConstantImpactMul(rfs, Param);

                        if (Param == 1d)
                            return new ElasticityImpactMul1(srf);
                        return new ElasticityImpactMul(srf, Param);
                    }
                default:
					throw new InvalidProgramException();
			}
			
		}
	}
}
