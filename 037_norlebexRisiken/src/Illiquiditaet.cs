// Conditions of SimpleConditionComponent that deliver extra results; the insolvency checks themselves
// (illiquidity, over-indebtedness) are Evdavik.Sim.Conditions' (074), as the document's own illiquidity is.
using System.Collections.Generic;
using Evdavik.Properties;
using Evdavik.Sim;

namespace norlebex.Risiken
{
    /// <summary>A condition that can deliver extra results (e.g. the amount by which it was missed).</summary>
    public interface IOptionalResultsProvider
    {
        IEnumerable<ResultRequest> OptionalResults();
        IValueSource<double> GetResult(string name);
    }
}
