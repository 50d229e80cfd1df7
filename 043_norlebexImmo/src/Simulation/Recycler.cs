/*
 * Keeps one factory of reusable ContractPhase objects, built by the parameterless constructor, and
 * clears it on demand.
 */
namespace norlebex.Immo.Simulation
{
    public class Recycler
    {
        public readonly RecyclingFactory<ContractPhase> phases;
        public Recycler()
        {
            phases = new RecyclingFactory<ContractPhase>(() => new ContractPhase());
        }
        public void Clear() { phases.Clear(); }
    }
}
