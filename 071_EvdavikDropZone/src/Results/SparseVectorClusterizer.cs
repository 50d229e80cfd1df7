/*
 * Counts how often each distinct value occurs, keyed by its float rounding, while fewer than
 * cluster_number distinct values appear; FinalResult returns one point cluster per value, sorted
 * by the given comparer.
 */
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.DropZone.Results
{
	public class SparseVectorClusterizer
	{
		private readonly int m_cluster_number;
		private readonly Dictionary<float, int> m_table;

		public SparseVectorClusterizer(int cluster_number)
		{
			m_cluster_number = cluster_number;
			m_table = new Dictionary<float, int>(cluster_number);
		}
		private bool bFull = false;
		/// <summary>
		/// A new value that would bring the table to cluster_number keys sets IsFull instead of
		/// being stored, so at most cluster_number - 1 keys exist, e.g. 299 for 300; known keys
		/// keep counting.
		/// </summary>
		public void RegisterValue(double d)
		{
			float ff = (float)d;
			Dictionary<float, int> table = m_table;

			if (table.TryGetValue(ff, out int count))
			{
				table[ff] = count + 1;
			}
			else if (table.Count + 1 == m_cluster_number)
				bFull = true;
			else
				table[ff] = 1;
		}
		public bool IsFull { get { return bFull; } }

		public RawHistogram FinalResult(float totalValueCount, IComparer<histogramcluster> comparer)
		{
			return new RawHistogram(m_table.Select(t => new histogramcluster
			{
				lowerlimit = t.Key,
				upperlimit = t.Key,
				frequence = t.Value / totalValueCount,
				absolute = t.Value,
			}).OrderBy(x => x, comparer).ToArray(), new HistogramScale(HistogramStyle.constant, 0, m_cluster_number)
				);
		}
	}
}
