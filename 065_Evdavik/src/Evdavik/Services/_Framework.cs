/*
 * Reads the requested niveaus service, keyed in Framework.Simulation.Sole, from the central
 * provider.
 */
using Evdavik.Framework.Simulation;

namespace Evdavik.Services
{
    public static class _Framework
    {
        public static INiveausRequested NiveausRequested(this ICentralServiceProvider services) => services.Get(Framework.Simulation.Sole.NiveausRequested);
    }
}
