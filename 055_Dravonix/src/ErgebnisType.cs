using System;

namespace Dravonix
{
    /// <summary>Which organisational units of the catalogue get their own simulation results (DravonixData.ET).</summary>
    [Flags]
    public enum ErgebnisType
    {
        Gesamt = 1,
        Ressorts = 2,
        Hauptabteilungen = 4,
        Abteilungen = 8,
        All = Gesamt | Ressorts | Hauptabteilungen | Abteilungen
    }
}
