/*
 * Combinable bit flags for import filtering: five one-bit relevance classes plus the bits Qantif
 * and NonQuantif, with alias names sharing the same bits.
 */
using System;

namespace norlebex.Risiken.RisikoInventar
{
    [Flags]
    public enum ImportFilterFlags
    {
        None = 0,
        Risiko1 = 1 << 0,
        Risiko2 = 1 << 1,
        Risiko3 = 1 << 2,
        Risiko4 = 1 << 3,
        Risiko5 = 1 << 4,
        AnyRisk = Risiko1 | Risiko2 | Risiko3 | Risiko4 | Risiko5,
        Qantif = 1 << 5,
        NonQuantif = 1 << 6,
        AnyQuanti = Qantif | NonQuantif,
        /// <summary>
        /// All is 127: AnyRisk is 31 (bits 0 to 4) and AnyQuanti is 96 (bits 5 and 6).
        /// </summary>
        All = AnyRisk | AnyQuanti,
        // Names the importer (079 ImportRisiken) reads: relevance classes and with/without losses.
        Relevanz1 = Risiko1, Relevanz2 = Risiko2, Relevanz3 = Risiko3, Relevanz4 = Risiko4, Relevanz5 = Risiko5,
        WithSchaden = Qantif, WithoutSchaden = NonQuantif
    }
}
