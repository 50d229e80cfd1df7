/*
 * Sorts arrays in place with a quicksort, and tests whether any level in a sorted set of levels in
 * the unit interval falls between two values. The test uses two 256-bucket lookup tables, so each
 * check costs two array reads. NiveauCache keeps the levels ascending, optionally stored as one
 * minus the given values. It lazily builds and links a partner cache of the opposite orientation,
 * and caches variants extended by time-adjusted levels for each period. SummaryValueComparer lets
 * Summary objects act as keys compared by value.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Algebra.Collections;
using Evdavik.Collections;

namespace Evdavik.DropZone
{
    public class SummaryValueComparer : IEqualityComparer<Summary>
    {
        public bool Equals(Summary x, Summary y)
        {
            // A null x equals only a null y; a non-null x delegates to EqualValues, which receives
            // y as is, including null.
            return x == null ? y == null : x.EqualValues(y);
        }
        public int GetHashCode(Summary obj)
        {
            return obj == null ? 0 : obj.GetValueOnlyHashCode();
        }
    }
    public abstract class Sorter<TKey, TValue> where TKey : IComparable
    {
        protected TValue[] m_data;
        protected abstract TKey KeyOf(int i);

        /// <summary>
        /// Hoare-style partition around the key at the middle position, sorting data[first..last]
        /// inclusive in place by Key. The scans need no bounds checks because the pivot key lies
        /// inside the range. The method recurses on the left part and loops on the right part.
        /// </summary>
        public static void KVP_quicksort(KeyValuePair<TKey, TValue>[] data, int first, int last)
        {
            while (last > first)
            {
                TKey mid = data[first + ((last - first) / 2)].Key;
                int left = first - 1;
                int right = last + 1;
                for (; ; )
                {
                    do ++left; while (data[left].Key.CompareTo(mid) < 0);
                    do --right; while (data[right].Key.CompareTo(mid) > 0);
                    if (left < right)
                    {
                        KeyValuePair<TKey, TValue> tmp = data[left];
                        data[left] = data[right];
                        data[right] = tmp;
                    }
                    else break;
                }
                KVP_quicksort(data, first, left - 1);
                first = right + 1;

            }
        }

        public Sorter(TValue[] data)
        {
            m_data = data;
        }

        /// <summary>
        /// Same scheme as KVP_quicksort but over m_data, reading keys through KeyOf and comparing
        /// through the overridable CompareTo; last is inclusive.
        /// </summary>
        public void quicksort(int first, int last)
        {
            while (last > first)
            {
                TKey mid = KeyOf(first + ((last - first) / 2));
                int left = first - 1;
                int right = last + 1;
                for (; ; )
                {
                    do ++left; while (CompareTo(left, mid) < 0);
                    do --right; while (CompareTo(right, mid) > 0);
                    if (left < right)
                    {
                        TValue tmp = m_data[left];
                        m_data[left] = m_data[right];
                        m_data[right] = tmp;
                    }
                    else break;
                }
                quicksort(first, left - 1);
                first = right + 1;

            }
        }
        protected virtual int CompareTo(int i, TKey other)
        {
            return KeyOf(i).CompareTo(other);
        }
    }

    public class ValueSorter<TKey> : Sorter<TKey, TKey> where TKey : IComparable
    {
        /// <summary>
        /// Sorts data in place during construction; the instance carries no further result.
        /// </summary>
        public ValueSorter(TKey[] data, int first, int last) : base(data)
        {
            quicksort(first, last);
        }
        public ValueSorter(TKey[] data) : this(data, 0, data.Length - 1) { }

        protected override TKey KeyOf(int i)
        {
            return m_data[i];
        }
    }
    public class NiveauCache
    {
        protected const int partbits = 8;
        protected const int parts = 1 << partbits;
        protected const double dparts = (double)parts;
        /// <summary>
        /// smaller[b] is the index of the first level &gt;= b/256, or int.MaxValue if none;
        /// larger[b] is the index of the last level &lt;= (b+1)/256, or -1 if none.
        /// </summary>
        protected readonly int[] smaller, larger;
        protected readonly double[] niveaus;
        protected readonly bool m_Reversed;
        protected readonly double[] m_original;
        protected NiveauCache m_other;
        /// <summary>
        /// Per-period caches; key 0 is set to this instance, so period 0 returns this cache itself.
        /// </summary>
        AutoDictionary<int, NiveauCache> m_timeadjusted;

        public double[] Niveaus { get { return niveaus; } }
        public bool Reversed { get { return m_Reversed; } }
        public int Length { get { return niveaus.Length; } }
        private NiveauCache()
        {
            m_timeadjusted = new AutoDictionary<int, NiveauCache>(TimeAdjustedNiveau);
            m_timeadjusted[0] = this;
        }
        private NiveauCache TimeAdjustedNiveau(int period)
        {
            // Adjustment works on values in the caller's orientation, so a reversed cache starts
            // from m_original and passes its flag on, which re-applies the 1 - x mapping.
            double[] source = m_Reversed ? m_original : niveaus;
            // Keeps every original value and appends an adjusted copy of each value other than
            // 0.5.
            return new NiveauCache(source.Concat(from x in source where x != 0.5 select Summary.TimeAdjustdedNiveau(x, period)).ToArray(), m_Reversed);

        }
        public NiveauCache IncludeTimeAdjusted(int period)
        {
            return m_timeadjusted[period];
        }
        /// <summary>
        /// Builds the opposite orientation from the same input values and links back to nc;
        /// GetReversed and GetUnreversed store the result in nc.m_other, completing the pair.
        /// </summary>
        protected NiveauCache(NiveauCache nc) : this(nc.Reversed ? nc.m_original : nc.niveaus, !nc.Reversed)
        {
            m_other = nc;
        }
        /// <summary>
        /// At least one value is required, because niveaus[0] is read below. Without Reverse, the
        /// caller's array itself is kept and sorted in place.
        /// </summary>
        public NiveauCache(double[] quantile, bool Reverse = false) : this()
        {
            if (Reverse)
            {
                m_original = quantile;
                niveaus = new double[quantile.Length];
                for (int i = 0; i < quantile.Length; ++i) niveaus[i] = 1.0 - quantile[i];
            }
            else
            {
                niveaus = quantile;
            }
            m_Reversed = Reverse;
            Array.Sort(niveaus);
            smaller = new int[parts];
            larger = new int[parts];

            // Example with levels {0.1, 0.5, 0.9}: bucket 25 starts at 25/256≈0.0977, so
            // smaller[25]=0; bucket 26 starts at ≈0.1016, past 0.1, so smaller[26]=1.
            int j = 0;
            double x, o = niveaus[j];

            for (int i = 0; i < parts; ++i)
            {
                x = i / dparts;
                while (o < x)
                {
                    if (++j == niveaus.Length) //Last entry;
                    {
                        while (i < parts) smaller[i++] = int.MaxValue;
                        break;
                    }
                    o = niveaus[j];
                }
                if (i < parts) smaller[i] = j;
            }

            // With the same levels, larger[24]=-1 because its end 25/256≈0.0977 is below 0.1,
            // while larger[25]=0 because 26/256≈0.1016 covers 0.1.
            j = 0;
            o = niveaus[j];
            for (int i = 0; i < parts; ++i)
            {
                x = (i + 1) / dparts;
                while (o <= x)
                {
                    if (++j == niveaus.Length)
                    {
                        while (i < parts) larger[i++] = niveaus.Length - 1;
                        break;
                    }
                    o = niveaus[j];
                }
                if (i < parts) larger[i] = j - 1;
            }
        }
        public NiveauCache GetReversed()
        {
            if (Reversed) return this;
            return m_other ?? (m_other = new NiveauCache(this));
        }
        public NiveauCache GetUnreversed()
        {
            if (!Reversed) return this;
            return m_other ?? (m_other = new NiveauCache(this));
        }

        public NiveauCache GetRight(bool ReversedCache)
        {
            if (!ReversedCache)
                return GetUnreversed();

            else
                return GetReversed();
        }

        /// <summary>
        /// True when some level may lie between x's bucket and y's bucket, so levels up to 1/256
        /// outside [x, y] also count; x and y must lie in [0, 1). With the levels above, (0.05,
        /// 0.09) gives 0 &lt;= -1, which is false, and (0.05, 0.1) reaches bucket 25, which is
        /// true.
        /// </summary>
        public bool CheckRange(double x, double y)
        {
            return smaller[(int)Math.Floor(x * dparts)] <= larger[(int)Math.Floor(y * dparts)];
        }
        /// <summary>
        /// Integer form of the test for x/anz and y/anz, where (x &lt;&lt; 8) / anz picks the
        /// bucket; for example, anz=1000 and x=100 give bucket 25.
        /// </summary>
        public bool CheckRange(long x, long y, int anz)
        {
            return smaller[(x << partbits) / anz] <= larger[(y << partbits) / anz];
        }
        /// <summary>
        /// Maps a sorted index back to the caller's scale; in a reversed cache this yields the
        /// given values in descending order.
        /// </summary>
        public double DisplayNiveau(int i)
        {
            if (Reversed)
            {
                return 1.0 - niveaus[i];
            }
            else
            {
                return niveaus[i];
            }
        }
    }
}
