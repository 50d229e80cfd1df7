/*
 * Prime factorisation by trial division. Factorise returns the factors with repeats.
 * FactoriseSummary and Summarize return a map from each factor to its exponent.
 */
using System.Collections.Generic;

namespace norlebex.Immo.Simulation
{
	public static class PrimeFactorization
	{
		private const int flen = 50;
		private static readonly int[] factors = new int[]{2,3,5,7,11,13,17,19,23,29,31,37,41,43,47,53,59,61,67,71,
		73,79,83,89,97,101,103,107,109,113,127,131,137,139,149,151,157,163,167,173,179,181,191,193,197,199,
		211,223,227,229,233,239,241,251,257,263,269,271};

		public class FactorSummary:Dictionary<int, int>
		{
			public void Add(int factor)
			{
				int exponent;
				if (TryGetValue(factor, out exponent))
					this[factor] = exponent + 1;
				else
					this[factor] = 1;
			}

			/// <summary>
			/// True when the factor occurs at least exponent times; 360 summarises to {2:3, 3:2,
			/// 5:1}, so Contains(2, 2) holds.
			/// </summary>
			public bool Contains(int factor, int exponent)
			{
				int e;
				return TryGetValue(factor, out e) && exponent <= e;
			}
		}

		public static int[] Factorise(int nnum)
		{
			List<int> _factors = new List<int>();

			int fIndex = 0;
			int num = 2;
			int Num = nnum;
			while (num * num <= Num)
			{
				if (Num % num == 0)
				{
					_factors.Add(num);
					Num /= num;
				}
				else
				{
					// Divisors come from the prime table first, then rise by two from its last
					// used entry.
					if (fIndex < flen) num = factors[fIndex++];
					else num += 2;
				}
			}

			// Any remainder above one is prime; for 45 the 5 is left once 3 squared exceeds it.
			if (Num != 1)
				_factors.Add(Num);

			return _factors.ToArray();
		}

		public static FactorSummary FactoriseSummary(int num)
		{ 
			var list=new FactorSummary();

			// Zero and one are stored as their own factor with exponent 1.
			if (num == 0 || num == 1)
				list.Add(num);
			else
			{
				for (int factor = 2; factor * factor <= num; )
				{
					if (num % factor == 0)
					{
						list.Add(factor);
						num = num / factor;
					}
					else
						factor += 1;
				}

				if (num != 1)
					list.Add(num);
			}

			return list;
		}

		public static FactorSummary Summarize(int[] factor)
		{
			var list = new FactorSummary();

			foreach (var i in factor)
				list.Add(i);

			return list;
		}


	}
}
