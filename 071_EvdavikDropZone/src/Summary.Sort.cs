using System;

namespace Evdavik.DropZone
{
	/// <summary>
	/// In-place sorting and selection on pointer ranges [first, last] (both inclusive), used by
	/// the quantile statistics; NaN sorts behind every number.
	/// </summary>
	public partial class Summary
	{
		private static bool Less(double a, double b) => a < b || (!double.IsNaN(a) && double.IsNaN(b));

		public static unsafe void double_quicksort(double* first, double* last)
		{
			while (first < last)
			{
				double pivot = first[(last - first) / 2];
				double* i = first, j = last;
				while (i <= j)
				{
					while (Less(*i, pivot)) i++;
					while (Less(pivot, *j)) j--;
					if (i <= j) { double t = *i; *i = *j; *j = t; i++; j--; }
				}
				// recurse into the smaller part, loop on the larger one
				if (j - first < last - i) { double_quicksort(first, j); first = i; }
				else { double_quicksort(i, last); last = j; }
			}
		}

		/// <summary>Sorts the values and moves the keys (same length) along.</summary>
		public static unsafe void double_quicksort_keys(double* first, double* last, int* kfirst, int* klast)
		{
			while (first < last)
			{
				double pivot = first[(last - first) / 2];
				double* i = first, j = last;
				int* ki = kfirst, kj = klast;
				while (i <= j)
				{
					while (Less(*i, pivot)) { i++; ki++; }
					while (Less(pivot, *j)) { j--; kj--; }
					if (i <= j)
					{
						double t = *i; *i = *j; *j = t;
						int k = *ki; *ki = *kj; *kj = k;
						i++; j--; ki++; kj--;
					}
				}
				double_quicksort_keys(first, j, kfirst, kj);
				first = i; kfirst = ki;
			}
		}

		public static unsafe void int_quicksort_keys(int* first, int* last, int* kfirst, int* klast)
		{
			while (first < last)
			{
				int pivot = first[(last - first) / 2];
				int* i = first, j = last;
				int* ki = kfirst, kj = klast;
				while (i <= j)
				{
					while (*i < pivot) { i++; ki++; }
					while (pivot < *j) { j--; kj--; }
					if (i <= j)
					{
						int t = *i; *i = *j; *j = t;
						int k = *ki; *ki = *kj; *kj = k;
						i++; j--; ki++; kj--;
					}
				}
				int_quicksort_keys(first, j, kfirst, kj);
				first = i; kfirst = ki;
			}
		}

		/// <summary>Sorts the indexes [ifirst, ilast] by the values they point to in data; data stays as it is.</summary>
		public static unsafe void double_quicksort_indexed(double* data, int* ifirst, int* ilast)
		{
			while (ifirst < ilast)
			{
				double pivot = data[ifirst[(ilast - ifirst) / 2]];
				int* i = ifirst, j = ilast;
				while (i <= j)
				{
					while (Less(data[*i], pivot)) i++;
					while (Less(pivot, data[*j])) j--;
					if (i <= j) { int t = *i; *i = *j; *j = t; i++; j--; }
				}
				double_quicksort_indexed(data, ifirst, j);
				ifirst = i;
			}
		}

		/// <summary>
		/// The item that stands at position qItem (counted from base) once [first, last] is
		/// sorted; the range is partly reordered. Positions outside the range are clamped to it.
		/// </summary>
		public static unsafe double QLargestItem(int qItem, double* first, double* last, double* @base)
		{
			double* k = @base + qItem;
			if (k < first) k = first;
			if (k > last) k = last;
			while (first < last)
			{
				double pivot = first[(last - first) / 2];
				double* i = first, j = last;
				while (i <= j)
				{
					while (Less(*i, pivot)) i++;
					while (Less(pivot, *j)) j--;
					if (i <= j) { double t = *i; *i = *j; *j = t; i++; j--; }
				}
				if (k <= j) last = j;
				else if (k >= i) first = i;
				else break;
			}
			return *k;
		}

		/// <summary>Like QLargestItem, for data that is nearly sorted already (insertion sort of the range).</summary>
		public static unsafe double QLargestItemAlmostSorted(int qItem, double* first, double* last, double* @base)
		{
			for (double* p = first + 1; p <= last; p++)
			{
				double v = *p;
				double* q = p - 1;
				while (q >= first && Less(v, *q)) { q[1] = *q; q--; }
				q[1] = v;
			}
			double* k = @base + qItem;
			if (k < first) k = first;
			if (k > last) k = last;
			return *k;
		}

		/// <summary>
		/// Orders the data so that every quantile position of the levels (and the tails behind
		/// them) is in place; here the whole range is sorted.
		/// </summary>
		internal static unsafe void double_quicksort_niveaus(NiveauCache nc, double* first, double* last, double* @base, int count)
		{
			double_quicksort(first, last);
		}
	}
}
