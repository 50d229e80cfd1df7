/*
 * Declares three double-valued positions, each built from its string name through an implicit
 * conversion.
 */
using Evdavik.Properties;

namespace norlebex.Sanierung.Kredite
{
    internal static class Positionen
    {
        public static KnownPosition<double> Finanzrating = "Finanzrating";
        public static KnownPosition<double> FinanzratingPD = "FinanzratingPD";
        public static KnownPosition<double> FinanzratingPD2 = "FinanzratingPD2";
    }
}
