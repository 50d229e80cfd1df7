/*
 * Array helpers that compare two arrays without failing on null and scan an array once for the
 * index or element holding the smallest or largest value. The index scans return -1 for an empty
 * array and 0 for a one-element array. On ties they keep the earliest position.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.Risiken.Zielwert
{
    public static class ArrayExtension
    {
        public static bool ArrayEquals<T>(this T[] arr1, T[] arr2, IEqualityComparer<T> comparer)
        {
            // The same reference, including two nulls, is equal without comparing any elements;
            // exactly one null is unequal.
            if (arr1 == arr2) return true;
            if (arr1 == null) return arr2 == null;
            if (arr2 == null) return false;
            return arr1.SequenceEqual(arr2, comparer);
        }

        public static int IndexOfMin<T>(this T[] arr) where T : IComparable<T>
        {
            if (arr.Length < 2) return arr.Length - 1;
            int idx = 0;
            T min = arr[0];
            // Strict less-than keeps the first of equal minima, so {3, 1, 1} yields 1, not 2.
            for (int i = 1; i < arr.Length; i++) if (arr[i].CompareTo(min) < 0)
                {
                    idx = i;
                    min = arr[i];
                }
            return idx;
        }

        public static int IndexOfMin<R, T>(this R[] arr, Func<R, T> selector) where T : IComparable<T>
        {
            if (arr.Length < 2) return arr.Length - 1;
            int idx = 0;
            T min = selector(arr[0]);
            for (int i = 1; i < arr.Length; i++)
            {
                // The selector runs once per element, and the running minimum is kept as a key so
                // it is not computed again.
                T cmin = selector(arr[i]);
                if (cmin.CompareTo(min) < 0)
                {
                    idx = i;
                    min = cmin;
                }
            }
            return idx;
        }

        public static R MinElement<R, T>(this R[] arr, Func<R, T> selector) where T : IComparable<T>
        {
            switch (arr.Length)
            {
                // An empty array yields default(R), which for reference types cannot be told apart
                // from a null element.
                case 0: return default;
                case 1: return arr[0];
                default:
                    R res = arr[0];
                    T min = selector(arr[0]);
                    for (int i = 1; i < arr.Length; i++)
                    {
                        T cmin = selector(arr[i]);
                        if (cmin.CompareTo(min) < 0)
                        {
                            res = arr[i];
                            min = cmin;
                        }
                    }
                    return res;
            }
        }

        public static int IndexOfMax<T>(this T[] arr) where T : IComparable<T>
        {
            if (arr.Length < 2) return arr.Length - 1;
            int idx = 0;
            T max = arr[0];
            for (int i = 1; i < arr.Length; i++) if (arr[i].CompareTo(max) > 0)
                {
                    idx = i;
                    max = arr[i];
                }
            return idx;
        }
    }
}
