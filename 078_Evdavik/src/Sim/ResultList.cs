/*
 * A dictionary of results keyed by ResultName; missing keys give null instead of an exception. The
 * three-part indexer treats the WildCard bit in the period or alternative as permission to fall
 * back to entries stored with -1 in that position. Both equality comparers defer to the name
 * types' own Equals and GetHashCode.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Evdavik.DropZone;

namespace Evdavik.Sim
{
	[Serializable]
	public class ResultList<T> : IROResultList<T>, IEnumerable<T> where T : class
	{
		/// <summary>
		/// Bit 30 marks a wildcard; it is masked off before the exact lookup, so the real period or
		/// alternative still matches first.
		/// </summary>
		public const int WildCard = 1 << 30;

		readonly Dictionary<ResultName, T> m_results;

		public ResultList()
		{
			m_results = new Dictionary<ResultName, T>(new ResultNameComparer());
		}

		public void Add(ResultName name, T value)
		{
			try
			{
				m_results.Add(name, value);
			}
			catch (Exception exc)
			{
				// Dictionary.Add rejects a duplicate key; the error is rethrown as an
				// InvalidOperationException that names the key.
				throw new InvalidOperationException("Result with key " + name.ToString() + " already exists", exc);
			}
		}

		public void Remove(ResultName name)
		{
			m_results.Remove(name);
		}

		public void Clear()
		{
			m_results.Clear();
		}

		protected T GetResult(ResultName key)
		{
			T t;
			if (!m_results.TryGetValue(key, out t))
			{
				return null;
			}

			return t;
		}

		/// <summary>
		/// A bare name looks up period 0 and alternative 0.
		/// </summary>
		public T this[string key] => GetResult(new ResultName(key, 0, 0));

		public T this[ResultName name]
		{
			get { return GetResult(name); }
		}

		/// <summary>
		/// Search for a  name period alternative combination taking wildcards into account
		/// search order is
		/// exact match
		/// name any-match
		/// any name-match
		/// any-match any
		/// </summary>
		public T this[string name, int period, int alternative]
		{
			get
			{
				T res;
				// For example, period 3|WildCard with alternative 2 tries (name, 3, 2) and then
				// (name, -1, 2). The steps for a wildcard alternative are skipped because the
				// alternative has no flag.
				res = GetResult(new ResultName(name, period & ~WildCard, alternative & ~WildCard));
				if (res != null)
				{
					return res;
				}

				if ((period & WildCard) != 0)
				{
					res = GetResult(new ResultName(name, -1,               alternative & ~WildCard));
					if (res != null)
					{
						return res;
					}
				}

				if ((alternative & WildCard) != 0)
				{
					res = GetResult(new ResultName(name, period & ~WildCard, -1));
					if (res != null)
					{
						return res;
					}
				}

				if ((period & WildCard) != 0 && (alternative & WildCard) != 0)
				{
					res = GetResult(new ResultName(name, -1, -1));
					if (res != null)
					{
						return res;
					}
				}

				return null;
			}
		}


		/// <summary>
		/// Maps a negative n to -(n+1), so -1 becomes 0 and -5 becomes 4. Unlike negation,
		/// int.MinValue does not overflow.
		/// </summary>
		protected static int abs(int value)
		{
			if (value >= 0)
			{
				return value;
			}

			return -(value + 1);
		}

		public T[] FilterBy(string name)
		{
			// Names are compared case-insensitively here, whatever the dictionary's comparer does.
			return m_results.Keys.Where(x => {var a=x; return string.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase);})
			                .Select(x => this[x])
			                .ToArray();
		}

		IEnumerator<T> IEnumerable<T>.GetEnumerator()
		{
			return m_results.Values.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return m_results.Values.GetEnumerator();
		}
	}

	[Serializable]
	public class ResultNameComparer : IEqualityComparer<ResultName>
	{
		bool IEqualityComparer<ResultName>.Equals(ResultName r1, ResultName r2)
		{
			return  r1.Equals(r2);
		}

		int IEqualityComparer<ResultName>.GetHashCode(ResultName r1)
		{
			return r1.GetHashCode();
		}
	}

	public class IResultNameComparer : IEqualityComparer<IResultName>
	{
		bool IEqualityComparer<IResultName>.Equals(IResultName r1, IResultName r2)
		{
			return r1.Equals(r2);
		}

		int IEqualityComparer<IResultName>.GetHashCode(IResultName r1)
		{
			return r1.GetHashCode();
		}
	}
}
