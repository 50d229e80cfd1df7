/*
 * Two uniform damage distributions built on Schadensverteilung: one on the interval from min to
 * min + len, and one on [0, 1). Draw reads one NextDouble from the inherited m_generator while
 * holding a lock on that generator, then scales it by the length and shifts it by the minimum.
 * Draw(niveau) applies the same mapping to a level the caller supplies and leaves the generator
 * untouched. For example, min 2 and len 3 map niveau 0.5 to 3.5.
 */
using static Evdavik.Central;

namespace Evdavik.Destiny {
	/// <summary>
	/// Schadensverteilung Uniform von min bis max
	/// </summary>
	public class SchadensverteilungIntervall : Schadensverteilung, IDistributionRange {
		private readonly double m_min, m_length;

        /// <summary>
        /// Schadensverteilung in einem Intervall [min, min + len)
        /// </summary>
		public SchadensverteilungIntervall(double min, double len) {
			m_min = min;
			m_length = len;
		}
        /// <summary>
        /// Erzeuge einen skalaren Schaden.
        /// </summary>
		public override double Draw() {
            double d; 
            // Only the generator call is locked, so draws sharing one generator do not interleave;
            // the scaling runs after the lock is released.
            lock (m_generator) {
                d = m_generator.NextDouble();
            }
            return m_min + m_length * d;
		}

        public override double Draw(double niveau) {
            return m_min + m_length * niveau;
        }

        public override string ToString() {
            // The inherited name goes first through placeholder {2}, and the upper bound is shown
            // as min + length.
            return string.Format("{2}=Intervall gleichverteilt [{0}, {1}]", m_min, m_min + m_length, name);
        }

        public override int MinimumSample() { return 10000; }

        public double Minimum { get { return m_min; } }

        public double Maximum { get { return m_min + m_length; } }
	}

    /// <summary>
    /// Schadensverteilung uniform in [0, 1)
    /// </summary>
    public class SchadensverteilungEqual : Schadensverteilung, IDistributionRange {

        public SchadensverteilungEqual() {
        }

        public override double Draw() {
            double d;
            lock (m_generator) {
                d = m_generator.NextDouble();
            }
            return d;
        }

        /// <summary>
        /// The identity mapping applies because the level is already a value in [0, 1).
        /// </summary>
        public override double Draw(double niveau) {
            return niveau;
        }

        public override string ToString() {
            return "Intervall [0;1) gleichverteilt";
        }

        public override int MinimumSample() { return 10000; }
        public double Minimum { get { return 0; } }
        public double Maximum { get { return 1; } }
    }
}
