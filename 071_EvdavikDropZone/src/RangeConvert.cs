/*
 * Encodes histogram clusters as short base-64 strings and decodes them back. A float is snapped to
 * the grid start + k*step and stored as the difference from the previous grid index; counts are
 * stored as differences shifted by 2000. Values 0 to 3999 are written directly as two characters,
 * while other values go into a StreamBig side table and are written as 4000 plus their table
 * position. Distinct triples get one-character ids, and their table travels separately as a hash
 * string. Encoder and decoder keep running previous values, so both must process items in the same
 * order from the same Reset state.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Evdavik.Numerics;

namespace Evdavik.DropZone
{
    public class FloatToIntStream
    {
        public readonly float start;
        public readonly float step;

        public FloatToIntStream(float start, float step)
        {
            // Zur Fehlerdeteltion
            if (Single.IsNaN(start)) throw new ArgumentException();
            if (Single.IsNaN(step) || (step == 0)) throw new ArgumentException();
            this.start = start;
            this.step = step;
        }
        public float FromInt(int value)
        {
            // Negative indices come back as NaN: this covers the -1 that ToInt returns for NaN or
            // infinity and any value below start.
            if (value < 0) return Single.NaN;
            return start + (value * step);
        }

        public int ToInt(float value)
        {
            if (DoubleExtension.IsNaNOrInfinity(value)) return -1;
            // Math.Round rounds halves to even. Example: with start 0 and step 0.5, the value 1.3
            // gives 2.6, which rounds to 3, and FromInt maps 3 back to 1.5.
            return (int)Math.Round((value - start) / step);
        }
    }

    public class IntDiffStream
    {
        /// <summary>
        /// Running previous value, starting at 0. Example: 5, 8, 6 encode as 5, 3, -2, and adding
        /// those back in the same order yields 5, 8, 6.
        /// </summary>
        private int lastint;

        public int ToIntDiff(int n)
        {
            int diff = n - lastint;
            lastint = n;
            return diff;
        }

        public int FromIntDiff(int diff)
        {
            return lastint += diff;
        }

        public void Reset()
        {
            lastint = 0;
        }
    }

    public class IntDiffStreamOffset
    {
        private int lastint;

        /// <summary>
        /// Shifts differences from -2000 to 1999 into 0 to 3999, the range that StreamBig writes
        /// directly. Example: 10 then 7 encode as 2010 and 1997.
        /// </summary>
        public const int treshold_offset = 2000;

        public int ToIntAbsolute(int n)
        {
            int diff = n - lastint;
            lastint = n;
            return diff + treshold_offset;
        }

        public int FromIntAbsolute(int diff)
        {
            return lastint += diff - treshold_offset;
        }

        public void Reset()
        {
            lastint = 0;
        }
    }

    public class MaxStream
    {
        public int CheckMax(int value)
        {
            if (value > max) { max = value; }
            return value;
        }

        private int max = Int32.MinValue;
    }

    public class ToTupel
    {
        readonly StreamBig big;

        public ToTupel(StreamBig big)
        {
            this.big = big;
        }

        private readonly Dictionary<Tuple<int, int, int>, uint> hash = new Dictionary<Tuple<int, int, int>, uint>();

        /// <summary>
        /// Ids start at 1 and follow first-seen order; a repeated triple returns its existing id.
        /// </summary>
        public uint RegisterABC(int a, int b, int c)
        {
            Tuple<int, int, int> tuple = new Tuple<int,int,int>(a, b, c);

            uint n ;
            if(hash.TryGetValue(tuple, out n)){return n;}

            n = (uint)(hash.Count + 1);
            hash.Add(new Tuple<int, int, int>(a, b, c), n);
            return n;
        }

        /// <summary>
        /// Anzahl er Tupel zur Erkennung ob das Maximum überschritten wurde
        /// </summary>
        public int Count { get { return hash.Count; } }

        public string HashString()
        {
            // Each triple becomes six characters, two per component after adding 1, listed in id
            // order so that triple i of the string has id i + 1.
            var data = from item in hash
                       orderby item.Value
                       select String.Format("{0}{1}{2}",big.ToBase64(item.Key.Item1 + 1),big.ToBase64(item.Key.Item2 + 1),big.ToBase64(item.Key.Item3 + 1));
            return String.Join("", data);
        }
    }

    public class FromTupel
    {
        private Tuple<int, int, int>[] reversehash;

        private readonly IntDiffStream intDiff;
        private readonly FloatToIntStream floatint;
        readonly StreamBig big;

        public FromTupel(IntDiffStream intDiff, FloatToIntStream floatint,StreamBig big)
        {
            this.intDiff = intDiff;
            this.floatint = floatint;
            this.big = big;
        }

        public histogramcluster FromClusterTupel(char index)
        {
            try
            {
                // Id 0, or an id past the loaded table, throws inside the try, so null is
                // returned.
                if (reversehash == null) return null;
                uint cc = Base64Converter.FromBase64ToUInt(index);
                var tuple = reversehash[(int)(cc - 1)];

                // Each component advances the shared running value, so they must be decoded in the
                // order in which RegisterABC took _a, _b and _c.
                float lower = floatint.FromInt(intDiff.FromIntDiff(tuple.Item1));
                float center = floatint.FromInt(intDiff.FromIntDiff(tuple.Item2));
                float upper = floatint.FromInt(intDiff.FromIntDiff(tuple.Item3));

                return new histogramcluster { lowerlimit = lower , center = center , upperlimit = upper };
            }
            catch (Exception)
            {
                return null;
            }
        }

        public void FromHashString(string hashstr)
        {
            // A null or empty string keeps any table that was loaded earlier.
            if (String.IsNullOrEmpty(hashstr)) return;
            if ((hashstr.Length % 6) != 0) throw new InvalidOperationException();

            int count = hashstr.Length / 6;

            reversehash = new Tuple<int, int, int>[count];

            for (int i = 0; i < count; i++)
            {
                int start = i * 6;
                int c1 = big.FromBase64(hashstr.Substring(start, 2));
                int c2 = big.FromBase64(hashstr.Substring(start + 2, 2));
                int c3 = big.FromBase64(hashstr.Substring(start + 4, 2));
                reversehash[i] = new Tuple<int, int, int>(c1-1, c2-1, c3-1);
            }
        }
    }

    public sealed class RangeConvert
    {
        private readonly IntDiffStream intDiff;
        private readonly FloatToIntStream floatint;
        public readonly StreamBig big;
        private readonly IntDiffStreamOffset absoluteDiff;
        private readonly ToTupel toTupel;
        private readonly FromTupel fromTupel;
        public float start { get { return floatint.start; } }
        public float step { get { return floatint.step; } }

        public const int Granularity = 10000;

        public RangeConvert(float start, float step)
        {
            intDiff = new IntDiffStream();
            floatint = new FloatToIntStream(start, step);
            absoluteDiff = new IntDiffStreamOffset();
            big = new StreamBig();
            toTupel = new ToTupel(big);
            // fromTupel shares intDiff and floatint with this class, so decoding clusters moves
            // the same running value that ToIntDiff and ToFloatDiff use.
            fromTupel = new FromTupel(intDiff,floatint,big);
        }

        public void Reset()
        {
            // Leaves toobigtohash and the StreamBig side table as they are.
            intDiff.Reset();
            absoluteDiff.Reset();
        }

        public string ToBase64(int value)
        {
            return big.ToBase64(value);
        }
        public int FromBase64(string text)
        {
            return big.FromBase64(text);
        }



        public int ToIntDiff(float value)
        {
            return intDiff.ToIntDiff(floatint.ToInt(value));
        }
        public float ToFloatDiff(int value)
        {
            return floatint.FromInt(intDiff.FromIntDiff(value));
        }

        public void ToIntAbsoluteBig(int absolute)
        {
            // Advances the count's running value exactly as ToIntAbsolute does and only registers
            // the result with big. Counts repeated afterwards through ToClusterTupel give the same
            // differences only after Reset.
            big.ToBig(ToIntAbsolute(absolute));
        }

        public int ToIntAbsolute(int absolute)
        {
            return absoluteDiff.ToIntAbsolute(absolute);
        }
        public int FromIntAbsolute(int diff)
        {
            return absoluteDiff.FromIntAbsolute(diff);
        }
             

        public string ToClusterTupel(int absolute, uint nIndex)
        {
            // Two characters hold the count difference and one holds the triple id. Example: count
            // 50 after Reset gives 50 + 2000 = 2050 = 32*64 + 2, so "W2", and id 1 appends "1" for
            // "W21".
            return ToBase64(ToIntAbsolute(absolute)) + Base64Converter.ToBase64(nIndex);
        }

        public histogramcluster FromClusterTupel(string cluster, int nStart, int nTotal)
        {
            // Decoded outside the try, so the count's running value advances even when the triple
            // lookup fails. An nTotal of 0 gives infinity or NaN for frequence rather than an
            // exception.
            var absolute = FromIntAbsolute(FromBase64(cluster.Substring(nStart, 2)));
            try
            {
                var cl = fromTupel.FromClusterTupel(cluster[nStart + 2]);
                if (cl == null) return null;

                cl.absolute = absolute;
                cl.frequence = absolute / (double)nTotal;
                return cl;
            }
            catch (Exception)
            {
                return null;
            }
        }
        private int WidthToInt(float value)
        {
            var num = intDiff.ToIntDiff(floatint.ToInt(value));
            return big.ToBig(num);
        }

        public UInt32 RegisterABC(float _a, float _b, float _c)
        {
            // If the side table grows, a component needed an escape code, which the hash string
            // cannot carry.
            var originalsize = big.Count;

            int a = WidthToInt(_a);
            int b = WidthToInt(_b);
            int c = WidthToInt(_c);
            var newsize = big.Count;
            
            if (originalsize != newsize) toobigtohash = true;
            // A component of 3999 becomes 4000 once HashString adds 1, which lands in the escape
            // range. Once set, toobigtohash stays set, Reset does not clear it, and
            // UInt32.MaxValue is returned.
            if ((a == StreamBig.smallest_big_number - 1) || (b == StreamBig.smallest_big_number - 1) || (c == StreamBig.smallest_big_number - 1)) toobigtohash = true;
            if (toobigtohash) return UInt32.MaxValue;
            return toTupel.RegisterABC(a, b, c);
        }

        private bool toobigtohash = false;

        public bool ValidateHash()
        {
            if (toobigtohash) return false;
            // Ids must fit in the single character that FromClusterTupel reads.
            if (toTupel.Count > 62) return false;
            return true;
        }

        public string HashString()
        {
            return toTupel.HashString();
        }

        public void FromHashString(string hashstr)
        {
            fromTupel.FromHashString(hashstr);
        }

    }



    public class StreamBig
    {
        public const int smallest_big_number = 4000;

        /// <summary>
        /// Side table of values outside 0 to 3999, created on first use. A value's list position
        /// defines its escape code, so the decoder must load the same table through FromBigString.
        /// </summary>
        private List<int> big;


        public int ToBig(int diff)
        {
            if ((diff < 0) || (diff >= smallest_big_number))
            {
                if (big == null) { big = new List<int>(); }
                if(!big.Contains(diff))big.Add(diff);
            }
            return diff;
        }

        public string ToBase64(int value)
        {
            if ((value < 0) || (value >= smallest_big_number))
            {
                int index = big.IndexOf(value);
                if (index < 0) { throw new InvalidOperationException(); }
                // Example: if -2500 is the first registered value, it has index 0 and is written
                // as 4001 = 62*64 + 33, which is "_X".
                value = smallest_big_number + (index + 1);
            }

            // Padding keeps every code two characters wide: 5 becomes "05", and 0, which encodes
            // to an empty string, becomes "00".
            return Base64Converter.ToBase64((uint)value).PadLeft(2, '0');
        }

        public int Count { get { return (big == null) ? 0 : big.Count; } }

        public int FromBase64(string text)
        {
            int value = (int)Base64Converter.FromBase64ToUInt(text);
            if (big != null)
            {
                // Reverses ToBase64, so 4001 maps to the entry at index 0. Without a table, codes
                // of 4000 and above come back unchanged.
                if(value >= smallest_big_number)return big[value - smallest_big_number - 1];
            }
            return value;
        }

        public void FromBigString(string bigstr)
        {
            // Replaces the table with the semicolon-separated integers, parsed with invariant
            // culture, keeping their listed order so that the positions match.
            if (big != null) { big.Clear(); }
            if (!String.IsNullOrEmpty(bigstr))
            {
                if(big == null) big = new List<int>();
                big.AddRange(from item in bigstr.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                             select Int32.Parse(item, NumberStyles.Any, NumberFormatInfo.InvariantInfo));
            }
        }

        public string ToBigString()
        {
            // Returns null only if no table was ever created; a table that was emptied gives an
            // empty string.
            if (big != null) { return String.Join(";", big); }
            return null;
        }

        public bool ValidateBig()
        {
            return (Count < 90);
        }
    }
}
