/*
 * Interval between von and bis for testing values against a target.
 */
namespace norlebex.Risiken.Zielwert
{
    public class ZRange
    {
        public double von { get; set; }
        public double bis { get; set; }

        /// <summary>
        /// True if either given value falls inside.
        /// </summary>
        public bool Intersect(double v, double b) => Contains(v) ? true : Contains(b);

        public bool Contains(double b) => von >= b ? bis <= b : bis >= b;
    }
}
