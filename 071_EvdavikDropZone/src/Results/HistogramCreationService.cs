using System.Collections.Generic;

namespace Evdavik.DropZone.Results
{
	public abstract class HistogramCreationService
	{
		protected HistogramCreationService() { }
		/// <summary>
		/// Target number of clusters for all histograms built by these services.
		/// </summary>
		public static readonly int cluster_number = 300;
		protected static readonly IComparer<histogramcluster> clusterComparer = new HistogramClusterComparer();

		//hierher verschoben, um Duplikate zu verbergen.
		private class HistogramClusterComparer : IComparer<histogramcluster>
		{
			#region IComparer<histogramcluster> Members

			/// <summary>
			/// Orders by lower limit with NaN first; the sign of the difference keeps the result at
			/// -1, 0 or 1.
			/// </summary>
			int IComparer<histogramcluster>.Compare(histogramcluster v1, histogramcluster v2)
			{
				if (double.IsNaN(v1.lowerlimit))
				{
					if (double.IsNaN(v2.lowerlimit)) return 0;
					return -1;
				}
				if (double.IsNaN(v2.lowerlimit)) return 1;
				return System.Math.Sign(v1.lowerlimit - v2.lowerlimit);
			}

			#endregion
		}
	}

	public struct RawHistogram
	{
		public readonly histogramcluster[] cluster;
		public readonly HistogramScale scale;
		public RawHistogram(histogramcluster[] cluster, HistogramScale scale)
		{
			// Both parts are required, so a RawHistogram built with this constructor always has a
			// cluster array and a scale.
			if (cluster == null || scale == null) throw new System.ArgumentNullException();
			this.cluster = cluster;
			this.scale = scale;
		}
	}

	public class SortedHistogramCreationService : HistogramCreationService
	{
		/// <summary>
		/// Histogram of a (possibly sorted) vector; the clusters do not depend on the order, so it
		/// is built as for an unsorted one.
		/// </summary>
		public RawHistogram SortedVector(BufVector vector, bool skipzeros, bool keepEquidistant)
		{
			return new GeneralHistogramCreationService().UnsortedVector(vector.data, skipzeros, keepEquidistant);
		}
	}
}
