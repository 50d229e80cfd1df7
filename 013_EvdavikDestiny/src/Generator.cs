using System;

namespace Evdavik.Destiny {
    /// <summary>
    /// Ein generischer Zufalls-Generator sollte verschiedene Metoden anbieten, um eine Zufallsziehung zu erzeugen.
    /// </summary>
    public abstract class Generator {
        /// <summary>
        /// Kann der TZG resettet werden?
        /// </summary>
        public abstract bool CanReset { get; }

        /// <summary>
        /// Reset im Falle von Pseudo-RNGs
        /// </summary>
        public abstract bool Reset();

        /// <summary>
        /// gibt die nächste Zahl zurück
        /// </summary>
        public abstract int Next();
        /// <summary>
        /// gibt die nächste Zahl zwischen 0 und maxValue-1 zurück
        /// wirft ArgumentOutOfRangeException
        /// </summary>
        public abstract int Next(int maxValue);
        /// <summary>
        /// gibt die nächste Zahl zwischen minValue und maxVallue-1 zurück
        /// wirft ArgumentOutOfRangeException
        /// </summary>
        public abstract int Next(int minValue, int maxValue);
        /// <summary>
        /// gibt die nächste double-Zahl zwischen 0.0 und 1.0 zurück (Wertebereich beinhaltet 1.0!)
        /// </summary>
        public abstract double NextDouble();
        /// <summary>
        /// gibt die nächste double-Zahl zwischen 0.0 und 1.0 zurück, die aber kleiner als
        /// maxValue sind.
        /// ArgumentOutOfRangeException wenn maxValue negativ.
        /// </summary>
        /// <param name="maxValue"></param>
        public abstract double NextDouble(double maxValue);
        /// <summary>
        /// gibt die nächste double-Zahl zwischen minValue und maxValue zurück.
        /// ArgumentOutOfRangeException wenn maxValue &lt; minValue
        /// </summary>
        public abstract double NextDouble(double minValue, double maxValue);
        /// <summary>
        /// gibt die nächsten Zufallsboolean zurück
        /// </summary>
        public abstract bool NextBoolean();
        /// <summary>
        /// befüllt buffer mit gleichverteilte Werte.
        /// ArgumentNullException wenn buffer null ist.
        /// </summary>
        public abstract void NextBytes(byte[] buffer);
        /// <summary>
        /// Gibt den initialen Seed zurück. Falls der Generator ein Seed verwendet.
        /// </summary>
        public abstract int? InitialSeed { get; }
    }
}
