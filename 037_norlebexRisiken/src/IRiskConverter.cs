/*
 * Converts one teldarel.data.Risiko into an array of SimRisiko entries.
 */
using System;

namespace norlebex.Risiken
{
    public interface IRiskConverter
    {
        SimRisiko[] Convert(teldarel.data.Risiko risiko);
    }
}
