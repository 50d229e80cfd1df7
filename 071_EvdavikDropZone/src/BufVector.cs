/*
 * Holds one variable's values over all loops in a double array, and IsSorted tracks whether data
 * is currently in ascending order. Every SetData overload writes into the existing array and
 * clears the flag, while Sort sorts in place and sets it.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.DropZone
{
    public class BufVector : IVector<double>
    {
	    public BufVector(Int32 loops)
	    {
		    IsSorted = false;
		    data = new double[loops];
	    }

	    /// <summary>
	    /// Uses the given array directly, so the vector and the caller share storage.
	    /// </summary>
	    public BufVector(double[] source)
	    {
		    IsSorted = false;
		    data = source;
	    }
	    public void SetData(double[] source)
		{
			// Copies only as many values as both arrays hold; a 3-element source into a 5-element
			// vector leaves the last two values unchanged.
			Buffer.BlockCopy(source, 0, data, 0, Math.Min(data.Length, source.Length) * sizeof(double));

			IsSorted = false;
		}

	    public void SetData(int targetstartat, double[] source)
		{
			// There is no length clamp here, so the source must fit from targetstartat onward or
			// BlockCopy throws.
			Buffer.BlockCopy(source, 0, data, targetstartat * sizeof(double), source.Length * sizeof(double));
		    IsSorted = false;
		}

		public void SetData(int targetstartat, ICollection<double> source)
		{
			source.CopyTo(data, targetstartat);

			IsSorted = false;
		}

		public void SetData(double[] source, int length)
		{
			Buffer.BlockCopy(source, 0, data, 0, Math.Min(data.Length, Math.Min(length, source.Length)) * sizeof(double));
			IsSorted = false;
		}
		public void SetData(ICollection<double> source)
		{
			source.CopyTo(data, 0);

			IsSorted = false;
		}

		public void SetData(IList<float> source)
		{
			// Each float is widened to double, and the source may not be longer than data.
			for (int i = 0; i < source.Count; i++)
				data[i] = source[i];

			IsSorted = false;
		}

		public unsafe void Sort()
		{
			fixed (double* a = data)
				Summary.double_quicksort(a, a + data.Length - 1);
			IsSorted = true;
		}

		public bool IsSorted { get; set; }

		public double[] data { get; }
	}
}
