/*
 * Samples a triangular distribution whose min, mode and max are themselves random. Each draw first
 * samples the three bounds from their own IDistribution, then maps a uniform level through the
 * triangular inverse CDF. The constructor takes the default generator from the central Randomizer
 * before it checks the arguments. Draw(double) alone is not supported, because a level fixes no
 * value without bounds.
 */
using System;
using System.Xml.Serialization;

using teldarel.common;
using Evdavik;
using Evdavik.Algebra;
using Evdavik.Basics;
using static Evdavik.Central;
using Evdavik.Destiny;

namespace Evdavik.Distribution
{
	public class MetaTriangularDistribution : IDistribution
	{
		protected readonly IDistribution m_min;
		protected readonly IDistribution m_mod;
		protected readonly IDistribution m_max;

		protected Generator m_Generator;

	 	public MetaTriangularDistribution(IDistribution min, IDistribution mod, IDistribution max)
	 	{
			m_Generator = Central.Instance.Get<Randomizer>(Randomizer.Key).GetDefaultGenerator();
	 		if( null == min )
	 			throw new ArgumentNullException("min");

	 		if( null == mod )
	 			throw new ArgumentNullException("mod");

	 		if( null == max )
	 			throw new ArgumentNullException("max");

			m_min = min;
			m_max = max;
	 		m_mod = mod;
	 	}

		public Generator Generator
		{
			get { return m_Generator; }
			set { m_Generator = value; }
		}

		public virtual double Draw()
		{
			specification spec = new specification
			{
				min = this.m_min.Draw(),
				mod = this.m_mod.Draw(),
				max = this.m_max.Draw(),
			};

			return Draw(m_Generator.NextDouble(), spec);
		}

		public double DrawLocked()
		{
			double niveau;
			specification spec = new specification();

			spec.min = this.m_min.DrawLocked();
			spec.mod = this.m_mod.DrawLocked();
			spec.max = this.m_max.DrawLocked();

			// The lock is on the generator instance itself, so threads sharing it take their
			// NextDouble calls one at a time. The sub-distributions handle their own locking
			// through DrawLocked.
			lock (m_Generator)
			{
				niveau = m_Generator.NextDouble();
			}


			return Draw(niveau, spec);
		}

		/// <summary>
		/// The bounds are random, so a level alone gives no value (as in MetaNormalDistribution).
		/// </summary>
		public double Draw(double niveau)
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Inverse CDF of a triangle, assuming min &lt;= mod &lt;= max and min &lt; max. Levels up
		/// to (mod - min) / (max - min) fall on the rising side. The second branch equals max -
		/// sqrt((1 - u)(max - mod)(max - min)). For example, with min 0, mod 2 and max 10 the
		/// threshold is 0.2. A level of 0.1 gives sqrt(2) ≈ 1.414, and 0.6 gives 10 - sqrt(32) ≈
		/// 4.343.
		/// </summary>
		public static double Draw(double niveau, specification spec)
		{
	 		double diff = spec.max - spec.min;
	 		double pos = spec.mod - spec.min;

	 		if (niveau <= (pos / diff))
	 		{
	 			return (spec.min + Math.Sqrt(niveau * pos * diff));
	 		}
	 		return (spec.max - Math.Sqrt((niveau - 1.0) * (spec.mod - spec.max) * diff));
		}

		public override string ToString()
		{
			return string.Empty;
		}

		public struct specification
		{
			public double min;
			public double mod;
			public double max;
	 	}
		public int MinimumSample()
		{
			return 10000;
		}
	}
}
