using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Destiny
{
	internal static class PoissonBase
	{
		/// <summary>
		/// Tables are cached per exact lambda value and shared by all Poisson generators. The
		/// dictionary has no locking.
		/// </summary>
		private static readonly Dictionary<double, PoissonList> m_lists = new Dictionary<double, PoissonList>();
		internal static PoissonList GetList(double lambda)
		{
			if (!m_lists.TryGetValue(lambda, out var list))
			{
				list = new PoissonList(lambda);
				m_lists[lambda] = list;
			}
			return list;
		}
		internal static bool HasList(double lambda) => m_lists.ContainsKey(lambda);
    }
	internal class PoissonList
	{
		private readonly double m_lambda;
		internal readonly double[] m_kumsum;
		internal readonly int[] i_kumsum;
		private double m_lastp;
		private readonly double m_entryEpsilon;
		
		public PoissonList(double lambda)
		{
			m_lambda = lambda;
			m_entryEpsilon = DetermineEntryEpsilon(lambda);

			// read half-table.Count for choosing entry-point (most values are not calculated)
			int step = (int)Math.Round(lambda * 1.2);
			var kumsum = new List<double>(step);
			// first entry with KV
			m_lastp = Math.Exp(-lambda);
			// exp(-lambda) underflows to 0 for large lambda, and the recurrence cannot start from
			// 0.
			if (m_lastp == 0) throw new OverflowException($"exp(lambda={lambda}) not supported");
			kumsum.Add(m_lastp);

			// add entries until 100% probability is stored: once first poits are read, 
			// rows are filled up in 10er steps until rows are complete
			do
			{
				AddEntry(step - 1, kumsum);
				step += 10;
			} while (kumsum.Last() < 1.0);

			m_kumsum = kumsum.ToArray();
			i_kumsum = new int[kumsum.Count];
			for(int i=0; i<kumsum.Count; i++)
			{
				i_kumsum[i] = (int) (kumsum[i] * int.MaxValue);
			}
		}
		private static double DetermineEntryEpsilon(double lambda)
		{
			// Large lambda starts with tiny probabilities, so a smaller cutoff keeps early entries
			// from ending the table too soon.
			if (lambda > 34) // exp(822) > double.MaxValue
				return 1e-32;
			return 1e-15;
		}
		private void AddEntry(int upto, List<double> kumsum)
		{
			double lastk = kumsum.Last();
			for (int i = kumsum.Count; i <= upto; i++)
			{
				// Poisson recurrence p(i) = p(i-1)*lambda/i.
				m_lastp *= m_lambda / i;
				if (m_lastp > m_entryEpsilon || i <= m_lambda)
				{
					// add next kumulative value to List
					lastk += m_lastp;
					kumsum.Add(lastk);
				}
				else
				{
					// Once a term falls below the cutoff the table is closed with exactly 1.0,
					// which guarantees every search terminates.
					kumsum.Add(1.0);
					break;
				}
			}
		}
		public double this[int k] => m_kumsum[k];

        public int Upwards(double r, int k)
        {
			double[] list = m_kumsum;
			do
			{
				k++;
			} while (list[k] < r);
			return k;
		}
        public int Downwards(double r, int k)
        {
			// Requires k >= 1 and list[k] >= r on entry.
			for (; m_kumsum[k - 1] >= r; k--) { }
			return k;
		}
	}
	/// <summary>
	/// slow but cares of more than 2.1 million samples per generator, if needed
	/// </summary>
	public class PoissonRandomSimple : Random
	{
		double[] m_list;
		public PoissonRandomSimple(double lambda)
		{
			m_list = PoissonBase.GetList(lambda).m_kumsum;
		}

		public override int Next()
		{
			double sample = Sample();
			int k = 0;
			// Linear scan from 0. It ends because the last entry is 1.0 and Sample() is below 1.
			for (; m_list[k] < sample; k++) { }
			return k;
		}
	}
	/// <summary>
	/// Poisson(lambda), lambda is determined by Random-ctor but not stored/known later
	/// </summary>
	public class PoissonRandom : Random
	{
		private readonly int m_ew;
		private readonly double m_p0;
		private readonly double m_pew;

		internal double[] m_kumsum;

		public PoissonRandom(double lambda)
		{
			var table = PoissonBase.GetList(lambda);
			m_kumsum = table.m_kumsum;

			// The search starts at floor(lambda), at least 1, so both directions walk only a few
			// steps. e.g. lambda = 3.7 starts at k = 3.
			m_ew = Math.Max(1, (int)Math.Floor(lambda));
			m_p0 = m_kumsum[0];
			// The table reaches index m_ew: it holds at least round(1.2*lambda) entries, or ends
			// with 1.0 beyond them.
			m_pew = m_kumsum[m_ew];
		}
        /// <summary>
        /// Returns floor(lambda), not lambda.
        /// </summary>
        public double Lambda => m_ew;
        public override int Next()
		{
			double sample = base.Sample();

			int k = m_ew;

			if (m_pew < sample)
			{	// p-w = Probability(Poisson(lambda) <= floor(lambda)) = max prob.,so probability to be smaller is higher
				double[] list = m_kumsum;
				do
				{
					k++;
				} while (list[k] < sample);
				return k;
			}
			else
			{
				// Below P(0) the answer is 0. This also keeps the downward loop from reading index
				// -1.
				if (sample < m_p0) return 0; // to small only zero can be returned
				while (m_kumsum[k - 1] >= sample)
				{
					k--;
				}
				return k;
			}
		}

        public override int Next(int maxValue) => throw new NotSupportedException();
        public override double NextDouble() => throw new NotSupportedException();
        /// <summary>
        /// Sample is overridden to throw, so Next calls base.Sample explicitly. The other Random
        /// members are blocked.
        /// </summary>
        protected override double Sample()=>throw new NotSupportedException();
        public override int Next(int minValue, int maxValue) => throw new NotSupportedException();
        public override void NextBytes(byte[] buffer) => throw new NotSupportedException();
    }
    /// <summary>
    /// Poisson(lambda), lambda is determined by Random-ctor but not stored/known later
	/// should be a little bit faster than PoissonRandom, because arithmetic is done with int instead of double
    /// </summary>
    public class PoissonRandomInt : Random
	{
		private readonly int m_ew;
		private readonly int m_p0;
		private readonly int m_pew;

		internal int[] m_kumsum;

		public PoissonRandomInt(double lambda)
		{
			var table = PoissonBase.GetList(lambda);
			m_kumsum = table.i_kumsum;

			m_ew = Math.Max(1, (int)Math.Floor(lambda));
			m_p0 = m_kumsum[0];
			m_pew = m_kumsum[m_ew];
		}
        public double Lambda => m_ew;
        public override int Next()
		{
			// base.Next() lies in [0, int.MaxValue). The last table entry 1.0 scales to
			// int.MaxValue, so the upward loop always stops.
			int sample = base.Next();

			int k = m_ew;

			if (m_pew < sample)
			{   // p-w = Probability(Poisson(lambda) <= floor(lambda)) = max prob.,so probability to be smaller is higher
				int[] list = m_kumsum;
				do
				{
					k++;
				} while (list[k] < sample);
				return k;
			}
			else
			{
				if (sample < m_p0) return 0; // to small only zero can be returned
				while (m_kumsum[k - 1] >= sample)
				{
					k--;
				}
				return k;
			}
		}
        public override int Next(int maxValue) => throw new NotSupportedException();
        public override double NextDouble() => throw new NotSupportedException();
        protected override double Sample()=>throw new NotSupportedException();
        public override int Next(int minValue, int maxValue) => throw new NotSupportedException();
        public override void NextBytes(byte[] buffer) => throw new NotSupportedException();
    }
}
