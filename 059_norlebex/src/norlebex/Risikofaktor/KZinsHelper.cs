/*
 * Extension that builds a credit-interest risk factor from a ZinsDefinition's rates, factor and
 * fix-from-start flag.
 */
using Evdavik.Aggr;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
    using norlebex.Divers;

    public static class KZinsHelper
    {
        public static IRisikofaktor KreditZins(this ZinsDefinition z, IFaktoreninventar fi, int startyear)
        {
            return Risikofaktor.KreditZins.Create(z.Festzins, z.Varzins, z.Factor, z.FixFromStart, startyear, fi);
        }
    }
}
