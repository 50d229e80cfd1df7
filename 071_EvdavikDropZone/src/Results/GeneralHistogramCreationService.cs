using System;

namespace Evdavik.DropZone.Results
{
	/// <summary>
	/// Die Klasse liefert einen Implementierung der Erstellung von normalen Histogrammen. Es werden nur Arrays 
	/// unterstützt.
	/// </summary>
	public class GeneralHistogramCreationService : HistogramCreationService
	{
		const bool skipnan = true;
		/// <summary>
		/// Counts distinct float values first; only when they fill the table are the values binned
		/// over the range.
		/// </summary>
		public unsafe RawHistogram UnsortedVector(double[] data, bool skipzeros, bool keepEquidistant)
		{
			double max = double.MinValue;
			double min = double.MaxValue;
			var constClusterizer = new SparseVectorClusterizer(cluster_number);
			Func<double, bool> accept = skipzeros ? (Func<double, bool>)Clusterizer.NoNNaNNonZeroFilter : (Func<double, bool>)Clusterizer.NoNNaNFilter;
			int Count = data.Length;
			fixed (double* pdouble = data)
			{
				double* ptr = pdouble;

				int ii = Count;
				while (ii-- > 0)
				{
					Double r = *ptr++;
					if(accept(r))
					{
						/*bestimme Wertebereich*/
						if (r > max) max = r;
						if (r < min) min = r;
						// Once the table is full it stops tracking, but min and max keep updating.
						if (!constClusterizer.IsFull)
							constClusterizer.RegisterValue(r);
					}
					else
						Count--;
				}
			}
			int validValues = Count;
			if (constClusterizer.IsFull)
			{ //es gibt mehr als die gewünschten anzahl Cluster, die Daten werden geclustert.
				var clusterizer = new Clusterizer(data, min, max, cluster_number, validValues, Count, accept);
				// keepEquidistant keeps equal widths; otherwise sparse ranges are re-split.
				return keepEquidistant ? clusterizer.FinalResult() : clusterizer.OptimizedFinalResult();
				}
			else
			{
				return constClusterizer.FinalResult(validValues, clusterComparer);
			}
		}


	}
}
