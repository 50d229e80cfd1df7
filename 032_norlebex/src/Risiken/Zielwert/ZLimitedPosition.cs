/*
 * One target value for a Y property at a period offset, with its tolerance range and the shared Y
 * slot index that ZFactory assigns.
 */
using System.Diagnostics;

namespace norlebex.Risiken.Zielwert
{
    [DebuggerDisplay("ZLimitedPosition {Position} {Zielwert}")]
    public class ZLimitedPosition
    {
        public readonly string Position;
        public readonly int OffsetPeriod;
        public double Zielwert { get; private set; }

        /// <summary>Absolute value that is considered equal to zielwert</summary>
        public ZRange ZielwertRange { get; set; }
        /// <summary>
        /// Stays 1 until RatingImpact.SetCurrentPeriod scales it to the period's original value.
        /// </summary>
        public double ToleranceY { get; set; } = 1;

        public ZLimitedPosition(string position, double zielwert, int offsetPeriod)
        {
            Position = position;
            Zielwert = zielwert;
            OffsetPeriod = offsetPeriod;
        }

        public int ZPositionIndex { get; set; }
        /// <summary>
        /// Flips only Zielwert; ZielwertRange keeps its bounds.
        /// </summary>
        public void Negate() => Zielwert = -Zielwert;
        public ZLimitedPosition Clone() => (ZLimitedPosition)MemberwiseClone();
    }
}
