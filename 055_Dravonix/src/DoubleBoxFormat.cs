/*
 * Extension methods for DoubleBox that set the display format before the value and scale fractions
 * to percent and back: 0.05 shows as 5, and 5 reads back as 0.05.
 */
using Evdavik.BaseCtrl;

namespace Dravonix
{
    /// <summary>DoubleBox value with display format and percent scaling (as PercentBox does), for DoubleUnitControl.</summary>
    internal static class DoubleBoxFormat
    {
        public static void SetDoubleValue(this DoubleBox box, double value, string format) { box.Format = format; box.SetDoubleValue(value); }
        public static void SetPercentValue(this DoubleBox box, double fraction, string format) => box.SetDoubleValue(fraction * 100, format);
        public static bool GetPercentValue(this DoubleBox box, out double fraction)
        {
            // The fraction is computed even when reading fails; only the returned bool says
            // whether it is usable.
            bool ok = box.GetDoubleValue(out double v);
            fraction = v / 100;
            return ok;
        }
    }
}
