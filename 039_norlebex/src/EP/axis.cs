/*
 * Linear scale from minvalue to maxvalue, with optional major and minor grid spacings in value
 * units, where 0 means none. scalevalue maps the range onto 0..1. mainstep and minorstep act as
 * iterators driven by an index the caller holds, starting at 0; each call yields the next grid
 * position, already scaled. The minor iterator skips positions that coincide with major lines.
 */
using System;

namespace norlebex.EP
{
    public class axis
    {
        float minvalue;
        float maxvalue;
        float majorgrid;
        float minorgrid;

        /// <summary>
        /// Number of major intervals; the setter turns a count into a spacing: a range of 4 with 2
        /// steps gives spacing 2.
        /// </summary>
        public float majorsteps
        {
            get
            {
                if (majorgrid != 0) return (maxvalue - minvalue) / majorgrid;
                return 0;
            }
            set => majorgrid = (maxvalue - minvalue) / value;
        }

        public double max => maxvalue;

        public double min => minvalue;

        public float minorteps
        {
            get
            {
                if (minorgrid != 0) return (maxvalue - minvalue) / minorgrid;
                return 0;
            }
            set
            {
                // The minor step count must be at least the major step count.
                if (value < majorsteps) throw new ArgumentException("minorsteps < majorsteps");
                minorgrid = (maxvalue - minvalue) / value;
            }
        }

        public axis(float min, float max, float major = 0, float minor = 0)
        {
            // An empty or inverted range is rejected, which keeps the division in scalevalue
            // non-zero.
            if (max <= min) throw new ArgumentException("max <= min");
            minvalue = min;
            maxvalue = max;
            majorgrid = major;
            minorgrid = minor;
        }

        public bool mainstep(ref int index, ref float value)
        {
            index++;
            // For (-5, -1, 2): index 1 gives -3, scaled 0.5; index 2 gives -1, scaled 1; index 3
            // needs 6 > 4 and returns false.
            if (majorgrid != 0 && majorgrid * index <= maxvalue - minvalue)
            {
                value = scalevalue(minvalue + index * majorgrid);
                return true;
            }
            return false;
        }

        public bool minorstep(ref int index, ref float value)
        {
            do
            {
                index++;
                if (minorgrid == 0 || minorgrid * index > maxvalue - minvalue) return false;
            } while (Math.IEEERemainder(minorgrid * index, majorgrid) == 0);
            value = scalevalue(minvalue + index * minorgrid);
            return true;
        }

        public float scalevalue(float value)
        {
            // Values outside the range give NaN; the ends map to 0 and 1, and -3 on -5..-1 gives
            // 0.5.
            if (value < minvalue || value > maxvalue) return float.NaN;
            if (value == minvalue) return 0;
            return (value - minvalue) / (maxvalue - minvalue);
        }
    }
}
