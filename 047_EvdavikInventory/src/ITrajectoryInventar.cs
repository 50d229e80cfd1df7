/*
 * Declares a contract that exposes an inventory's trajectories as one enumerable sequence.
 */
using System.Collections.Generic;
using Evdavik.Aggr;
using Evdavik.Sim;
using Evdavik.Properties;
using Evdavik.Compiler;
using static Evdavik.Central;

namespace Evdavik.Inventory
{
    public interface ITrajectoryInventar 
    {
        IEnumerable<Trajectory> TrajectoryInventar {get; }
    }
}
