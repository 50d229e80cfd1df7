/*
 * Declares an empty internal class with no members.
 */
using Evdavik.Aggr;

namespace norlebex.Holding
{
    internal class ssBuendelManager
    {
    }
}
