using System;

namespace norlebex.Risiken
{
    /// <summary>
    /// Abschnitte, die im Bericht erscheinen können.
    /// </summary>
    [Flags()]
    public enum PUSections
    {
        /// <summary>
        /// Plan-Unternehmensdaten
        /// </summary>
        PU = 1 << 0,
        /// <summary>
        /// Variable Anteile
        /// </summary>
        VarAnteile = 1 << 1,
        /// <summary>
        /// Fremdwährungen
        /// </summary>
        Fremdwaehrungen = 1 << 2,
        /// <summary>
        /// Kreditrahmen
        /// </summary>
        Kreditrahmen = 1 << 3,
        /// <summary>
        /// Korrelationen
        /// </summary>
        Korrelation = 1 << 4,
        /// <summary>
        /// Kommentar
        /// </summary>
        Comment = 1 << 5
    }
}
