/*
 * Serves as its own computed result: Compute returns the instance and IsEmpty always reports true.
 * Apply reads the year's verbindlichkeitenBanken value, and SetDocument takes no action.
 */
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Properties;
using norlebex.KreditSpiegel;
// using norlebex.uprofil.data;

namespace norlebex.FinanzNav
{
    public class NormalizerMember : IComputedMember<IPeriodModification>, IPeriodModification
    {
        public IPeriodModification Compute()
        {
            return this;
        }

        public bool IsEmpty() { return true; }

        public void Apply(PropertyProvider year, ModificationContext context)
        {
            double verbindlichkeitenBanken = year["verbindlichkeitenBanken"];
        }

        public void SetDocument(IDocument doc)
        {
        }
    }
}
