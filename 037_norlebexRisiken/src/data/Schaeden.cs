using System.Collections.Generic;
using System.Linq;

namespace norlebex.Risiken.data
{
    /// <summary>
    /// Order of the loss scenarios in the risk report: by loss amount (median), ascending or
    /// descending as the inventory says; the labels (small, middle, big) follow the same order.
    /// </summary>
    public static class Schaeden
    {
        public static void SortLabels(SortOrder so, string[] labels)
        {
            if (so == SortOrder.Descending) System.Array.Reverse(labels);
        }

        /// <summary>Sorts the scenarios of the risk in place (stable, so sorting again changes nothing).</summary>
        public static void SortSchaeden(SortOrder so, List<teldarel.data.Schaden> schaeden, teldarel.data.Risiko risiko)
        {
            var sorted = so == SortOrder.Descending ? schaeden.OrderByDescending(s => s.Quantil(0.5)).ToList() : schaeden.OrderBy(s => s.Quantil(0.5)).ToList();
            schaeden.Clear();
            schaeden.AddRange(sorted);
        }
    }
}
