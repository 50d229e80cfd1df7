/*
 * Declares a Run method and the Result array exposed as ergebnisse.
 */
using Evdavik.Sim;

namespace Evdavik.TimeSeries
{
    public interface IRFSimulation 
    { 
        void Run(); 
        Result[] ergebnisse { get; }
    }
}
