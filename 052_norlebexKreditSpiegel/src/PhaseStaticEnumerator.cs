/*
 * Runs a PhaseEnumerator once at construction, stores each yielded PhaseAbsolute in a list, and
 * returns that same list on every GetEnumerator call, so later passes don't recompute phases.
 */
namespace norlebex.KreditSpiegel
{
	using System.Collections.Generic;

	using teldarel.data;

	/// <summary>
	/// Phase enumerator.
	/// </summary>
	public class PhaseStaticEnumerator
	{
		private List<PhaseAbsolute> m_list;

		public PhaseStaticEnumerator(Kreditphasen kr, ZinsParam zp)
		{
			m_list = new List<PhaseAbsolute>();
			foreach (PhaseAbsolute p in new PhaseEnumerator(kr, zp))
				m_list.Add(p);
		}

		/// <summary>
		/// Call enumerator.
		/// </summary>
		public IEnumerable<PhaseAbsolute> GetEnumerator()
		{
			return m_list;
		}
	} // PhaseStaticEnumerator
} // namespace norlebex.KreditSpiegel
