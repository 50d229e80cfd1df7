using static Evdavik.Central;

namespace Evdavik.Destiny {
    /// <summary>
    /// Gleichverteilte Schadensfunktion in [0; 1)
    /// </summary>
    public class StandardUniformDistribution : IDistribution, IDistributionRange {
        /// <summary>
        /// Generator zur Generierung der Zufallszahlen.
        /// Der Zufallsgenerator sollte im Gegensatz zum Randomizer von Außen setzbar sein.
        /// </summary>
        public Generator Generator { get; set; }

        /// <summary>
        /// Create uniform distribution on [0, 1)
        /// </summary>
        public StandardUniformDistribution() {
            Generator = Central.Instance.Get<Randomizer>(Randomizer.Key).GetDefaultGenerator();
        }

        /// <summary>
        /// Not locked. Use DrawLocked when the generator is shared between threads.
        /// </summary>
        public double Draw() { 
            return Generator.NextDouble(); 
        }

        /// <summary>
        /// Erzeuge einen gleichverteilten Wert. Thread-safe.
        /// </summary>
        public double DrawLocked() {
            double d;
            // The lock object is the generator itself, so all DrawLocked calls on the same
            // generator run one at a time.
            lock (Generator) {
                d = Generator.NextDouble();
            }
            return d;
        }

        /// <summary>
        /// The level is the value, since the distribution function is the identity on [0, 1).
        /// </summary>
        public double Draw(double niveau) { return niveau; }

        public override string ToString() { return "Standard-Uniform-Distribution"; }

        public double Minimum { get { return 0; } }
        public double Maximum { get { return 1; } }
    }
}
