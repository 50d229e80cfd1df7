/*
 * Bins double values into a histogram with a fixed number of equal-width clusters between a given
 * min and max, recording for each cluster the count and the smallest and largest value actually
 * seen. The constructor fixes the width and registers the source at once through RegisterAll, so
 * FinalResult can be called right away and turns each non-empty cluster into a histogramcluster.
 * OptimizedFinalResult reuses empty clusters: it splits the bins into runs separated by empty ones
 * and reclusters each multi-valued run with more clusters via Clone, recursively.
 * SortedClusterizer fills the same clusters in one pass over a source it expects in ascending
 * order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Numerics;
using System.Diagnostics.Contracts;
using System.Diagnostics;

namespace Evdavik.DropZone.Results
{
	public class Clusterizer
	{
		#region Clusterdaten
		/// <summary>
		/// Running statistics of one bin: the number of values and the observed min and max; a
		/// default instance is empty, so the array needs no initialization.
		/// </summary>
		[DebuggerDisplay("Cluster {ValueCount} Values; [{Min}-{Max}]")]
		protected struct Cluster
		{
			int nCount;
			double dMin, dMax;
			/// <summary>
			/// Also true for an empty default cluster, where both bounds are 0, so callers test
			/// IsEmpty as well.
			/// </summary>
			internal bool IsSingleValue { get { return dMin == dMax; } }
			internal bool IsEmpty { get { return nCount == 0; } }
			internal int ValueCount { get { return nCount; } }
			internal double Min { get { return dMin; } }
			internal double Max { get { return dMax; } }

			public void Add(double value)
			{
				// The post-increment tests the count before this value: the first value sets both
				// bounds, later ones only widen them.
				if(nCount++ == 0)
				{
					dMin = dMax = value;
				}
				else
				{
					if(value < dMin) dMin = value;
					else if(value > dMax) dMax = value;
				}
			}
			/// <summary>
			/// Nutzen mit Vorsicht, diese Methode implementiert den Add()-befehl in Blöcken!
			/// </summary>
			public void Add(double value, int repeat)
			{
				// Adds repeat copies of one value at once: the bounds change as for one Add, then
				// the count grows by repeat.
				if(nCount == 0)
				{
					dMin = dMax = value;
				}
				else
				{
					if(value < dMin) dMin = value;
					else if(value > dMax) dMax = value;
				}
				nCount += repeat;
			}

			/// <summary>
			/// Overwrites the cluster completely; SortedClusterizer stores a run of values it
			/// counted itself.
			/// </summary>
			public void Set(double min, double max, int nCount)
			{
				this.nCount = nCount;
				this.dMin = min;
				this.dMax = max;
			}

			/// <summary>
			/// Empty clusters yield null so callers can drop them. A single-valued cluster becomes
			/// a point; otherwise the limits are the observed min and max and center is the bin
			/// center passed in, not the mean. frequence is count over totalValueCount, e.g. 30 of
			/// 120 gives 0.25.
			/// </summary>
			public histogramcluster ToHistogramCluster(double center, double totalValueCount)
			{
				if(IsEmpty) return null;
				histogramcluster r = new histogramcluster();
				if(IsSingleValue) r.center = r.upperlimit = r.lowerlimit = (float)dMin;
				else
				{
					r.lowerlimit = (float)dMin;
					r.upperlimit = (float)dMax;
					r.center = (float)center;
				}
				r.frequence = (float)(nCount / totalValueCount);
				r.absolute = nCount;
				return r;
			}
		}
		#endregion

		protected readonly double m_min;
		protected readonly double m_max;
		protected readonly Cluster[] m_cluster;
		/// <summary>
		/// Breite der einzelnen Cluster
		/// </summary>
		protected readonly double m_clusterwidth;
		private readonly int m_totalValueCount;
		protected readonly System.Func<double, bool> m_includeFilter;
		protected readonly double[] m_source;
		/// <summary>
		/// Set when the requested width was below float resolution near min; OptimizedFinalResult
		/// then returns the plain equidistant result.
		/// </summary>
		protected readonly bool m_reachedminimalwidth = false;

		public Clusterizer(double[] source, double min, double max, int cluster_count, int totalValueCount, int ExpectedValues, System.Func<double, bool> includeFilter)
		{
			if(DoubleExtension.IsNaNOrInfinity(min)) throw new ArgumentException("min");
			if(DoubleExtension.IsNaNOrInfinity(max)) throw new ArgumentException("max");
			if(cluster_count <= 0) throw new ArgumentException("cluster_count");


			m_min = min;
			m_max = max;
			m_totalValueCount = totalValueCount;
			m_cluster = new Cluster[cluster_count];
			m_includeFilter = includeFilter ?? NoNNaNFilter;
			m_source = source;
			// Degenerate range: no source scan, cluster 0 receives min ExpectedValues times if the
			// filter accepts it, and m_clusterwidth stays 0.
			if(min >= max)
			{
				if(m_includeFilter(min)) m_cluster[0].Add(min, ExpectedValues);
			}
			else
			{
				Double cluster = cluster_count;

				Double delta = max - min;
				Double expected_width = delta / cluster;

				//Checken, ob die Breite des Bereichs ausreicht, um die Clusteranzahl ausfüllen zu können
				//ist das nicht der Fall, dann muss als Clusterbreite das kleinste darstellbare Doublemehrfache verwendet werden
				//sowie die Clusteranzahl minimiert werden.
				//Note: Das kann nur passieren, wenn die Bereichsbreite nicht float-darstellbar ist, 
				//		aber eigheblich nur double[] geplottet wird.
				float nextfloat = ((float)min).SmallesPossibleAbsoluteIncrease() - (float)min;
				// If the width is finer than the gap SmallesPossibleAbsoluteIncrease gives for min
				// as a float, that gap is used and refinement is disabled.
				if(nextfloat > expected_width)
				{
					expected_width = nextfloat;
					m_reachedminimalwidth = true; ;
				}
				// The width is stepped up until delta over width is strictly below the cluster
				// count under all three formulations, so even d == max gets index at most
				// cluster_count - 1 in RegisterValue. E.g. min 0, max 10, 5 clusters: the width
				// ends just above 2 and 10 lands in cluster 4.
				do
				{
					expected_width = expected_width.SmallesPossibleAbsoluteIncrease();
				}
				while(delta >= cluster * expected_width ||
					  delta / cluster >= expected_width ||
					  delta / expected_width >= cluster);

				m_clusterwidth = expected_width;
				// RegisterAll is virtual and runs inside the base constructor, so an override sees
				// only fields set up to here.
				RegisterAll();
			}

		}

		/// <summary>
		/// OptimizedFinalResult builds its sub-range clusterizers through this, so overrides keep
		/// the subclass's registration strategy.
		/// </summary>
		public virtual Clusterizer Clone(double[] source, double min, double max, int cluster_count, int totalValueCount, int ExpectedValues, System.Func<double, bool> includeFilter)
		{
			Contract.Ensures(Contract.Result<Clusterizer>() != null);
			Contract.Ensures(Contract.Result<Clusterizer>().GetType() == GetType());

			return new Clusterizer(source, min, max, cluster_count, totalValueCount, ExpectedValues, includeFilter);
		}
		public virtual void RegisterAll()
		{
			for(int i = 0; i < m_source.Length; i++)
				RegisterValue(m_source[i]);
		}

		/// <summary>
		/// Default filter accepting any finite value; the next one also rejects zero.
		/// </summary>
		public static bool NoNNaNFilter(double d) { return !d.IsNaNOrInfinity(); }
		public static bool NoNNaNNonZeroFilter(double d) { return !d.IsNaNOrInfinity() && d != 0;}
		protected void RegisterValue(double d)
		{
			if(m_includeFilter(d)) //ignore NaN and Infinity
			{
				// Index = floor((d - m_min) / width), e.g. min 0, width 2, d 5 gives cluster 2;
				// accepted values must lie within [m_min, m_max].
				int index = (int)Math.Floor((d - m_min) / m_clusterwidth);
				m_cluster[index].Add(d);
			}
		}

		public int TotalRegisteredValues { get { return m_cluster.Sum(x => x.ValueCount); } }
		
		/// <summary>
		/// Centers are m_min + (i + 0.5) * width, e.g. min 0, width 2, i 1 gives 3; empty clusters
		/// are skipped, so output positions need not match cluster indices.
		/// </summary>
		IEnumerable<histogramcluster> ToHistogramCluster()
		{
			double dTotal = m_totalValueCount;
			for(int i=0; i<m_cluster.Length;i++)
			{
				histogramcluster cluster = m_cluster[i].ToHistogramCluster((float)(m_min + (i+0.5) * m_clusterwidth), dTotal);
				if (cluster != null) yield return cluster;
			}
		}

		public RawHistogram FinalResult()
		{
			return new RawHistogram(ToHistogramCluster().ToArray(), new HistogramScale(HistogramStyle.equidistant, m_clusterwidth, m_cluster.Length, m_min, m_max));
		}
		public RawHistogram OptimizedFinalResult()
		{
			if (m_reachedminimalwidth) return FinalResult();
			int totalClusters = m_cluster.Length;
			int superfluousClusters = 0;
			List<range> ranges = new List<range>();

			#region berechne ranges
			// With five or fewer clusters no ranges are built, superfluousClusters stays 0 and the
			// plain result is returned.
			if (totalClusters > 5)
			{
				// Cluster 0 always opens the first range; each empty cluster closes the current
				// run, counts as superfluous, and the next run starts after it. E.g. occupancy
				// [x,x,_,x,_,_,x] gives ranges 0-1, 3 and 6 with 3 superfluous clusters.
				int offset = 0;
				int clustercount = 1;
				//first: handle empty clusters
				for (int i = 1; i < totalClusters; i++)
				{
					if (m_cluster[i].IsEmpty)
					{
						superfluousClusters++;
						if (clustercount > 0)
						{
							ranges.Add(new range(m_cluster, offset, clustercount));
							clustercount = 0;
						}
						offset = i + 1;
					}
					else
					{
						clustercount++;
					}
				}
				if (clustercount > 0)
				{
					ranges.Add(new range(m_cluster, offset, clustercount));
				}
			}
			#endregion
			//das ist der Trivialfall, das beste ist was hier passieren kann ist, dass das alles nichts macht.
			if (superfluousClusters <= ranges.Count) return FinalResult();
			//second: distribute
			int multicluster = ranges.Count(x => !x.IsSingleValue);
			// Only ranges with more than one distinct value can use extra clusters.
			if (multicluster == 0) return FinalResult();
			// Superfluous clusters are spread evenly, the remainder going one each to the first
			// ranges: 7 over 3 ranges gives 3, 2, 2.
			int addClusters = superfluousClusters / multicluster;
			int remaining = superfluousClusters % multicluster;
			foreach (range r in ranges)
			{
				if (!r.IsSingleValue)
				{
					r.ExtraClusters = addClusters;
					if (remaining > 0)
					{
						r.ExtraClusters++;
						remaining--;
					}
				}
			}
			double dTotal = m_totalValueCount; //zur Vermeidung von implizitem double casting!
			List<histogramcluster> result = new List<histogramcluster>();
			for (int i = 0; i < ranges.Count; i++)
			{
				range r = ranges[i];
				if (r.IsSingleValue)
				{
					//add cluster to result
					var cluster = new histogramcluster();
					cluster.center = cluster.upperlimit = cluster.lowerlimit = (float)r.dMin;
					cluster.frequence = (float)(r.nCount / dTotal);
					cluster.absolute = r.nCount;
					result.Add(cluster);
				}
				else
				{
					// The sub-clusterizer rescans the whole source, so the filter limits it to
					// this range's interval, inclusive at both ends.
					Func<double, bool> filter = d => m_includeFilter(d) && (d >= r.dMin && d <= r.dMax);
					var clusterizer = Clone(m_source, r.dMin, r.dMax, r.NewClusters, m_totalValueCount, r.nCount, filter);
					// Recursion stops once a run has no spare empty clusters or the minimal width
					// was reached.
					result.AddRange(clusterizer.OptimizedFinalResult().cluster);
				}
			}

			// Clusters now differ in width, so the scale is marked wild with width 0, keeping the
			// original cluster count and range.
			return new RawHistogram(result.ToArray(), new HistogramScale(HistogramStyle.wild, 0, m_cluster.Length, m_min, m_max));
		}

		/// <summary>
		/// Zweckklasse zur Simulation einer "Struktwertvereinigung", genutzt zur internen Bearbeitung von Daten 
		/// aus unterschiedlichen Clustern.
		/// </summary>
		private class range
		{
			public readonly double dMin;
			public readonly double dMax;
			public readonly int nCount;
			private readonly int nCluster;
			/// <summary>
			/// Sums the counts of a run of consecutive clusters and takes the min of its first and
			/// the max of its last cluster.
			/// </summary>
			public range(Cluster[] cluster, int start, int count)
			{
				this.nCluster = count;
				this.nCount = 0;
				if (count > 0)
				{
					int n = 0;
					for (int i = start; i < start + count; i++) n += cluster[i].ValueCount;
					this.nCount = n;
					Cluster c = cluster[start];
					this.dMin = c.Min;
					this.dMax = cluster[start + count - 1].Max;
					// Only one non-empty cluster with one distinct value counts as single; such
					// ranges get no extra clusters.
					this.IsSingleValue = count == 1 && c.IsSingleValue && !c.IsEmpty;
				}

			}
			/// <summary>
			/// ist dieser Range nur aus einem Wert bestehend?
			/// </summary>
			public bool IsSingleValue { get; private set; }
			/// <summary>
			/// Anzahl Cluster zusätzlich
			/// </summary>
			public int ExtraClusters { get; set; }
			/// <summary>
			/// Cluster count for reclustering: the run's own clusters plus its share of the empty
			/// ones.
			/// </summary>
			public int NewClusters { get { return nCluster + ExtraClusters; } }
		}
	}

	public class SortedClusterizer : Clusterizer
	{
		public SortedClusterizer(double[] source, double min, double max, int cluster_count, int totalValueCount, int expectedValues, Func<double, bool> includeFilter) : base(source, min, max, cluster_count, totalValueCount, expectedValues, includeFilter)
		{
		}

		public override Clusterizer Clone(double[] source, double min, double max, int cluster_count, int totalValueCount, int ExpectedValues, Func<double, bool> includeFilter)
		{
			return new SortedClusterizer(source, min, max, cluster_count, totalValueCount, ExpectedValues, includeFilter);
		}

		/// <summary>
		/// Counts the current run and flushes it with Set when a value passes the upper boundary
		/// nextStep; a value equal to a boundary stays in the lower cluster, clusters jumped over
		/// stay empty, and the first run's min is m_min.
		/// </summary>
		public override void RegisterAll()
		{
			int offset = 0, counter = 0;
			double nextStep = m_min + m_clusterwidth;
			double cmin = m_min, cmax = nextStep;
			for (int i = 0; i < m_source.Length; i++)
			{
				double d = m_source[i];
				if (m_includeFilter(d))
				{
					while (d > nextStep)
					{
						if (counter > 0)
						{
							m_cluster[offset].Set(cmin, cmax, counter);
							counter = 0;
						}
						cmin = d;
						offset++;
						nextStep += m_clusterwidth;
					}
					counter++;
					cmax = d;
				}
			}
			// If the walk stepped past the last cluster, the remaining run is merged into it with
			// the block Add, widening its max.
			if (counter > 0)
				if (offset == m_cluster.Length) m_cluster[offset - 1].Add(cmax, counter);
				else m_cluster[offset].Set(cmin, cmax, counter);
		}

	}

}
