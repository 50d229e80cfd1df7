using System;
using System.Diagnostics;

namespace Evdavik.Destiny
{
	/// <summary>
	/// probability of an occurence
	/// </summary>
	[DebuggerDisplay("Occurence lkl={Wahrscheinlichkeit}")]
	public class Occurence
	{
		/// <summary>
		/// Draws compare Generator.Next() against the probability scaled to int.MaxValue.
		/// </summary>
		protected Generator m_Generator;
		/// <summary>
		/// probability of occurence higher values than int.MaxValue
		/// </summary>
		protected readonly int i_probability;
		/// <summary>
		/// create Occurence Instance to gerate occurences by given probability
		/// </summary>
		/// <param name="probability">0 -> 1</param>
		public Occurence(double probability)
		{
			// Open interval only. Certain or impossible events are handled by the Create
			// factories.
			if (probability >= 1) throw new ArgumentOutOfRangeException("Occurence probability >= 1.0");
			if (probability <= 0) throw new ArgumentOutOfRangeException("Occurence probability <= 0.0");
			// int.MaxValue = 2147483647
			i_probability = (int)(probability * int.MaxValue);
			m_Generator = Evdavik.Central.Instance.Get(Randomizer.Key).GetDefaultGenerator();
		}
        public double Wahrscheinlichkeit => i_probability / (int.MaxValue * 1.0);
        /// <summary>
        /// wait until lock on ctor-parameter Generator is aquiered and produce occurence
        /// </summary>
        public bool GenerateOccurenceLocked()
		{
			int random;
			lock (m_Generator)
			{
				random = m_Generator.Next();
			}

			// Uses <= while OccurenceDistribution uses <, so the same threshold gives a one-step
			// difference in hit count.
			return random <= i_probability;
		}
		/// <summary>
		/// produce occurence with given generator
		/// </summary>
		public bool GenerateOccurence() => m_Generator.Next() <= i_probability;
    }
	/// <summary>
	/// probability of an occurence with a replacement value in case of negative result
	/// </summary>
	[DebuggerDisplay("Occurence lkl={Wahrscheinlichkeit} OnTrue={trueValue} OnFalse={falseValue}")]
	public class Occurence<T>
	{
		/// <summary>
		/// delegate to have single general public way to draw Occurence or ocurence-less value
		/// </summary>
		public delegate T DrawDelegate();
		protected readonly Generator m_Generator;
		/// <summary>
		/// probability of occurence higher values than int.MaxValue
		/// </summary>
		protected readonly int i_probability;
		protected readonly T trueValue;
		protected readonly T falseValue;

		/// <summary>
		/// create Occurence Instance to gerate occurences by given probability
		/// </summary>
		/// <param name="probability">0 -> 1</param>
		public Occurence(double probability, T trueValue, T falseValue)
		{
			if (probability >= 1) throw new ArgumentOutOfRangeException("Occurence probability >= 1.0");
			if (probability <= 0) throw new ArgumentOutOfRangeException("Occurence probability <= 0.0");
			// int.MaxValue = 2147483647
			i_probability = (int)(probability * int.MaxValue);
			m_Generator = Evdavik.Central.Instance.Get(Randomizer.Key).GetDefaultGenerator();
			this.trueValue = trueValue;
			this.falseValue = falseValue;
		}
		/// <summary>
		/// Used only for the constant delegates. falseValue and the generator stay default and are
		/// never read there.
		/// </summary>
		private Occurence(T constValue)
		{
			trueValue = constValue;
		}

		private T ConstFunction() => trueValue;
        /// <summary>
        /// returns DrawDelegate either by a genertor-with-Occurence or const-value-delegate if already decided
        /// </summary>
        public static DrawDelegate Create(double probability, T trueValue, T falseValue)
		{
			// Probabilities at or beyond the bounds avoid the range check in the public
			// constructor by returning constant delegates.
			if (probability >= 1) return new DrawDelegate(new Occurence<T>(trueValue).ConstFunction);
			if (probability <= 0) return new DrawDelegate(new Occurence<T>(falseValue).ConstFunction);
			return new DrawDelegate(new Occurence<T>(probability, trueValue, falseValue).GenerateOccurence);
		}
		/// <summary>
		/// returns DrawDelegate either by a genertor-with-Occurence or const-value-delegate if already decided
		/// </summary>
		public static DrawDelegate CreateLocked(double probability, T trueValue, T falseValue)
		{
			if (probability >= 1) return new DrawDelegate(new Occurence<T>(trueValue).ConstFunction);
			if (probability <= 0) return new DrawDelegate(new Occurence<T>(falseValue).ConstFunction);
			return new DrawDelegate(new Occurence<T>(probability, trueValue, falseValue).GenerateOccurenceLocked);
		}
		public double Wahrscheinlichkeit => i_probability / (int.MaxValue * 1.0);
        /// <summary>
        /// wait until lock on ctor-parameter Generator is aquiered and produce occurence or oposit value
        /// </summary>
        public T GenerateOccurenceLocked()
		{
			int random;
			lock (m_Generator)
			{
				random = m_Generator.Next();
			}

			if (random > i_probability) return falseValue;
			else return trueValue;
		}
		/// <summary>
		/// produce occurence with given generator-ctor-parameter or oposit value
		/// </summary>
		public T GenerateOccurence()
		{
			if (m_Generator.Next() > i_probability) return falseValue;
			else return trueValue;
		}
	}
	/// <summary>
	/// Distribution, its value and the value of a given replacment
	/// </summary>
	[DebuggerDisplay("Occurence lkl={Wahrscheinlichkeit} OnTrue={m_internal} OnFalse={m_falseValue}")]
	public class OccurenceDistribution : Occurence, IDistribution, IDistributionRange
	{
		private readonly IDistribution m_internal;
		protected readonly double m_falseValue;

		/// <summary>
		/// The base constructor rejects probability outside (0,1). Create handles those bounds
		/// before construction.
		/// </summary>
		public OccurenceDistribution(IDistribution distribution, double probability, double FalseValue) : base(probability)
		{
			if (distribution == null) throw new ArgumentNullException("OccurenceDistribtion distribution==null");
			m_internal = distribution;
			m_falseValue = FalseValue;
		}

		public double Draw()
		{
			if (m_Generator.Next() < i_probability)
				return m_internal.Draw();
			return m_falseValue;
		}
        /// <summary>
        /// No level-based draw: the occurrence decision needs its own random number, separate from
        /// the inner level.
        /// </summary>
        public double Draw(double niveau)
        {
			throw new NotSupportedException("OccurenceDistribtion cannot produce random number without Generator");
        }
		public double DrawLocked()
		{
			bool occurence;
			lock (m_Generator)
			{
				occurence = m_Generator.Next() < i_probability;
			}

			if (occurence)
				return m_internal.DrawLocked();
			return m_falseValue;
		}

		public Generator Generator
		{
			get { return m_Generator; }
			set { m_Generator = value; }
		}

		public static IDistribution Create(IDistribution s, double lkl, double DefaultValue = 0)
		{
			if (lkl <= 0) return new Constant(DefaultValue);
			if (lkl >= 1) return s;
			return new OccurenceDistribution(s, lkl, DefaultValue);
		}

		public double Minimum
		{
			get
			{
				// Without a known inner range the bound is unbounded. Otherwise the fallback value
				// widens the range.
				if (!(m_internal is IDistributionRange)) return Double.NegativeInfinity;
				return Math.Min(((IDistributionRange)m_internal).Minimum, m_falseValue);
			}
		}
        public double Maximum
        {
            get
            {
                if (!(m_internal is IDistributionRange)) return Double.PositiveInfinity;
                return Math.Max(((IDistributionRange)m_internal).Maximum, m_falseValue);
            }
        }
    }
}
