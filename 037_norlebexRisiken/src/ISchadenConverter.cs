/*
 * Turns an array of teldarel.data.Schaden records into a sequence of ISchadensverteilung.
 */
using Evdavik.Destiny;
using System.Collections.Generic;

namespace norlebex.Risiken
{
    public interface ISchadenConverter
    {
        IEnumerable<ISchadensverteilung> ConvertSchaden(teldarel.data.Schaden[] schaden);
    }
}
