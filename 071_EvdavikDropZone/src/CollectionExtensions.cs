using System;
using System.Collections.Generic;
using System.Globalization;

namespace Evdavik.DropZone
{
    public static class CollectionExtensions
    {
        /// <summary>
        /// Returns true if the elements of this collection are the 
        /// same (but possibly not in the same order) as the other.
        /// If this collection is null, true is returned only if the
        /// other is null too.  false is returned if only the other is null.
        /// </summary>
        /// <typeparam name="T">Item type</typeparam>
        /// <param name="first">The first list to compare</param>
        /// <param name="second">Second list to compare</param>
        /// <returns>True if the lists are the "same"</returns>
        public static bool ContainsSameElementsAs<T>(this ICollection<T> first, IEnumerable<T> second)
        {
            // If one list is null, make sure the other one
            // is null too.
            if (first == null)
                return second == null;
            if (second == null)
                return false;

            // If they are the same object, return true
            if (ReferenceEquals(first, second))
                return true;

            // Make the comparison.
            return new HashSet<T>(first).SetEquals(second);
        }

        /// <summary>
        /// Returns true if the elements of this collection are the 
        /// same (but possibly not in the same order) as the other and
        /// elements are compared using the given comparer.
        /// If this collection is null, true is returned only if the
        /// other is null too.  false is returned if only the other is null.
        /// </summary>
        /// <typeparam name="T">Item type</typeparam>
        /// <param name="first">The first list to compare</param>
        /// <param name="second">Second list to compare</param>
        /// <param name="comparer">the comparer to use to compare elements.  If this is null, the default item comparer is used.</param>
        /// <returns>True if the lists are the "same"</returns>
        public static bool ContainsSameElementsAs<T>(this ICollection<T> first, IEnumerable<T> second, IEqualityComparer<T> comparer)
        {
            // If one list is null, make sure the other one
            // is null too.
            if (first == null)
                return second == null;
            if (second == null)
                return false;

            // If they are the same object, return true
            if (ReferenceEquals(first, second))
                return true;

            // Make the comparison.
            return new HashSet<T>(first, comparer).SetEquals(second);
        }

        public static bool Eq(this double d, double e)
        {
            // Exact equality is tried first; otherwise values agreeing to 14 significant digits
            // count as equal, so 0.1 + 0.2 and 0.3 compare equal.
            if (d.Equals(e)) return true;
            return String.Equals( d.ToString("G14", NumberFormatInfo.InvariantInfo),
                                        e.ToString("G14", NumberFormatInfo.InvariantInfo));
        }

        public static bool Eq(this float d, float e)
        {
            // Same scheme for float with 7 significant digits.
            if (d.Equals(e)) return true;
            return String.Equals(d.ToString("G7", NumberFormatInfo.InvariantInfo),
                                                e.ToString("G7", NumberFormatInfo.InvariantInfo));
        }
    }
}
