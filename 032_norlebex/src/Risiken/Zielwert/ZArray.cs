/*
 * Holds a run of points sampled along X, each carrying one Y per distinct target position. It
 * answers whether a target value lies between two samples and where the valid Y values start and
 * end.
 */
using System;
using Evdavik.Numerics;
using System.Linq;

namespace norlebex.Risiken.Zielwert
{
    public class ZArray
    {
        public ZElement[] Elements { get; }

        public ZArray(int count) => Elements = new ZElement[count];

        /// <summary>
        /// Only the two end slots are filled here; the inner slots are null.
        /// </summary>
        public ZArray(ZElement von, ZElement bis, int count)
        {
            Elements = new ZElement[count];
            Elements[0] = von;
            Elements[count - 1] = bis;
        }

        public double this[int index, ZPosition pos] => Elements[index].Y[pos.Index];

        public double this[int index, ZLimitedPosition pos] => Elements[index].Y[pos.ZPositionIndex];

        /// <summary>
        /// check values in array for 'pos' 
        /// </summary>
        public bool InRange(ZLimitedPosition pos)
        {
            double old = this[0, pos];
            double last = this[Elements.Length - 1, pos];
            // Assumes ascending values: true only if first ≤ Zielwert ≤ last.
            return pos.Zielwert >= old ? pos.Zielwert <= last : false;
        }

        public bool InRange(ZLimitedPosition pos, int lo, int up)
        {
            double old = this[lo, pos];
            // Works in either direction: with lo 5, up 2 and Zielwert 3, up is below 3, so lo must
            // be at least 3, which gives true.
            return this[up, pos] >= pos.Zielwert ? old <= pos.Zielwert : old >= pos.Zielwert;
        }

        public bool InRangeTolerant(ZLimitedPosition pos, int lo, int up) => pos.ZielwertRange?.Intersect(this[lo, pos], this[up, pos]) ?? false;

        public double Distance(ZLimitedPosition pos, int lo, int up) => this[up, pos] - this[lo, pos];

        /// <summary>
        /// Returns -1 when every Y for the position is NaN or infinite.
        /// </summary>
        public int FirstValid(ZLimitedPosition pos) => Array
            .FindIndex(Elements, x => 
            !x.Y[pos.ZPositionIndex].IsNaNOrInfinity());

        public int LastValid(ZLimitedPosition pos) => Array
            .FindLastIndex(Elements, x => 
            !x.Y[pos.ZPositionIndex].IsNaNOrInfinity());
    }
}
