namespace Evdavik.TimeSeries
{

    using Destiny;
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Indiziert Randomvariablen nach ihrem Namen. Der Inhalt ist readonly, gerichtet Mappt die Ziffern im Dispenser
    /// und zugleich von den randomvariablen zu den Ziffern. Diese Händele sind gerichtete Schnittpunkte im Festlegungsprozess
    /// der Parameterwerte. Derjenigegte die Ziffer setzt (SetPeriod), beschreibt die Umweltbedingung zu der Parameter
    /// fesgelegt werden. Derjenige der die Ziffer letztlich Abfragt (GetRandom) besorgt sich damit zum gegebenen Zeitpunk
    /// (satz Umweltbedingung) einen Parameterwert.
    /// </summary>
    public class RandomParameterIndex
    {
        /// <summary>
        /// Maps parameter names to dispenser indices. Keys are case-sensitive and an entry is
        /// replaced, not rejected, when the same name is set again.
        /// </summary>
        readonly Dictionary<string, Int<Dispenser>> Map;

        /// <summary>
        /// Creates a new empty random parameter index.
        /// </summary>
        public RandomParameterIndex()
        {
            Map = new Dictionary<string, Int<Dispenser>>();
        }

        /// <summary>
        /// Gets the random index, associated with the parameter key.
        /// </summary>
        /// <param name="key">The key name to seek for.</param>
        /// <returns>The Int-Index to the random or throws a InvalidProgramException if the name was not found in the list.</returns>
        public Int<Dispenser> this[string key]
        {
            // A missing key throws instead of returning Int.Invalid, so callers that may meet
            // unknown names must use Get.
            get {
                Int<Dispenser> idx;
                if (Map.TryGetValue(key, out idx))
                    return idx;
                throw new InvalidProgramException(String.Format("Key {0} not found in Parameter Index", key));
            }
            set {
                // Overwrites any existing index for the key; a second registration under the same
                // name silently replaces the first.
                Map[key] = value;
            }
        }

        /// <summary>
        /// Gets the random index, associated with the parameter key. Return Int.Invalid if the key was not found.
        /// </summary>
        /// <param name="key">The key to seek for.</param>
        /// <returns>The Int associated with that random or Int.Invalid if the key is not found.</returns>
        public Int<Dispenser> Get(string key)
        {
            Int<Dispenser> idx;

            if (Map.TryGetValue(key, out idx))
                return idx;

            // Unlike the indexer, a missing key is reported by value, so callers must compare
            // against Int.Invalid before use.
            return Int<Dispenser>.Invalid;
        }

        /// <summary>
        /// Gets the keys assigned with this random parameter index
        /// </summary>
        public IEnumerable<string> Keys { get { return Map.Keys; } }
    }
}
