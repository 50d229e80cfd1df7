/*
 * Gives strings dense integer indices in the order they are first registered, with case
 * sensitivity chosen at construction, and maps indices back to strings.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.Immo.Simulation
{
    public class StringIndex
    {
		#region Constructor

		public StringIndex(bool IgnoreCase)
		{
			m_kinds = new Dictionary<string, int>(IgnoreCase ? StringComparer.InvariantCultureIgnoreCase : StringComparer.InvariantCulture);
		}

		public StringIndex(int InitialSize, bool IgnoreCase)
		{
			m_kinds = new Dictionary<string, int>(InitialSize, IgnoreCase ? StringComparer.InvariantCultureIgnoreCase : StringComparer.InvariantCulture);
		}
		#endregion
		#region Methods

		/// <summary>
		///   returns the index of a data kind
		/// </summary>
		public int Register(string kind)
		{
			int idx;
			// New strings take the current count as their index. Registering "a", "b" and then "a"
			// again returns 0, 1 and 0.
			if (!m_kinds.TryGetValue(kind, out idx))
			{
				idx = m_kinds.Count;
				m_kinds.Add(kind, idx);
			}

			return idx;
		}

		public int SafeIndexOf(string kind)
		{
			// Throws KeyNotFoundException for a string that was never registered.
			return m_kinds[kind];
		}

		public string StringOf(int index)
		{
			// Scans every entry, taking linear time, and returns null for an unknown index.
			return (from x in m_kinds where x.Value == index select x.Key).FirstOrDefault();
		}
		#endregion
		#region Member

		private Dictionary<string, int> m_kinds;

		#endregion
    }
}
