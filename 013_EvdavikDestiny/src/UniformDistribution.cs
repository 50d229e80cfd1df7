using static Evdavik.Central;
using Evdavik.Algebra;

namespace Evdavik.Destiny {
    /// <summary>
    /// Unifrom distribution
    /// </summary>
    public class UniformDistribution {
        /// <summary>
        /// Methode zum Erzeugen einer Schadensverteilung.
        /// </summary>
        public static IDistribution Create(double min, double max) {
            // Equal bounds give a Constant instead of an interval of length zero.
            if (min == max) {
                return new Constant(min);
            } else {
                return new SchadensverteilungIntervall(min, max - min);
            }
        }
    }
}
