using System.Collections.Generic;

namespace norlebex.FinanzNav
{
	public static class ReferenceExtension
	{
		/// <summary>Position of the very object (reference equality) in the sequence, -1 if absent.</summary>
		public static int IndexOfReference<T>(this IEnumerable<T> items, T item) where T : class
		{
			int i = 0;
			foreach (var x in items)
			{
				if (ReferenceEquals(x, item)) return i;
				i++;
			}
			return -1;
		}
	}
}
