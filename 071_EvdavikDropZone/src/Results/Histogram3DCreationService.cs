/*
 * Builds one equidistant histogram per vector over a common value range: a first pass finds min
 * and max of the accepted values across every vector and counts each vector's accepted values,
 * then a Clusterizer per vector bins it over that shared range with cluster_number clusters.
 */
using System;

namespace Evdavik.DropZone.Results
{
	public class Histogram3DCreationService : GeneralHistogramCreationService
	{
		const bool skipnan = true;
		public unsafe RawHistogram[] UnsortedVector(BufVector[] data, bool skipzeros)
		{
			double max = double.MinValue;
			double min = double.MaxValue;
			Func<double, bool> accept = skipzeros ? (Func<double, bool>) Clusterizer.NoNNaNNonZeroFilter : (Func<double, bool>) Clusterizer.NoNNaNFilter;
			int[] counter = new int[data.Length];
			for (int j = 0; j < data.Length; j++)
			{
				int Count = data[j].data.Length;
				fixed (double* pdouble = data[j].data)
				{
					double* ptr = pdouble;
					int ii = Count;
					while (ii-- > 0)
					{
						Double r = *ptr++;
						if (accept(r))
						{
							if (r > max) max = r;
							if (r < min) min = r;
						}
						else
							Count--;
					}
				}
				counter[j] = Count;
			}
			RawHistogram[] result = new RawHistogram[data.Length];
			for (int j = 0; j < data.Length; j++)
			{
				int Count = counter[j];
				// Shared min and max give all histograms identical bins; the accepted count is the
				// total for frequencies.
				Clusterizer c = new Clusterizer(data[j].data, min, max, cluster_number, Count, counter[j], accept);
				result[j] = c.FinalResult();
			}
			return result;
		}

	}
}
