/*
 * One sample point: X, a Y per target position, and an optional nested array.
 */
using System.Diagnostics;

namespace norlebex.Risiken.Zielwert
{
    [DebuggerDisplay("X:{X} Y:{Y[0]}")]
    public class ZElement
    {
        public double X { get; }
        public double[] Y { get; }
        public ZArray Furcation { get; set; }

        public ZElement(double x, int positions)
        {
            X = x;
            Y = new double[positions];
        }

        public ZElement CloneNumbers()
        {
            // The shallow copy shares the Y array with the source, so a change to Y in one shows
            // in both; only the nested array link is dropped.
            ZElement retVal = (ZElement)MemberwiseClone();
            retVal.Furcation = null;
            return retVal;
        }
    }
}
