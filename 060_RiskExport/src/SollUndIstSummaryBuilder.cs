/*
 * Counts legend rows per target-versus-actual comparison value and renders them as a summary table
 * under a headline stating the count. PrepareSollUndIstSummary expands the legend with
 * CloneWithMassnahmen. DetermineTotalComparisonCount then tallies each comparison value, adds zero
 * entries for values that never occur, and drops excluded values and NichtBeurteilt. Finally it
 * appends a NichtBeurteilt entry that collects every row not counted elsewhere. Unlike
 * SollUndIstBuilder, no risk category is filtered out here.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.Risiken;
using norlebex.Risiken.Options;
using teldarel.data;
using RiskExport.Model;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Services;

namespace RiskExport
{
    internal static class SollUndIstSummaryBuilder
    {
        /// <summary>
        /// The returned text is used as a string.Format pattern with the count as its only
        /// argument, so it may reference {0} but no higher index.
        /// </summary>
        public delegate string VergleichToSummarizedText(VersicherungSollIstVergleich value);

        public static SollUndIstSummary PrepareSollUndIstSummary(SollUndIstBuilder.VergleichToText vergleichToText, VergleichToSummarizedText vergleichToSummarizedText,
                                                                 Localize localize, RiskExportSettings exportSettings, IDocument document)
        {
            var comparisons = new Legende(new RDoc(document)).legende
                                                             .SelectMany(l => l.CloneWithMassnahmen(false))
                                                             .DetermineTotalComparisonCount(exportSettings);
            // Count covers only the rows in the kept comparison values, not the NichtBeurteilt
            // remainder; this is the number shown in the headline.
            var riskCount = comparisons.Count;
            var comparisonCounts = comparisons.Comparisons.ToArray();
            return new SollUndIstSummary
            {
                Headline = RenderHeadline(localize, riskCount),
                Data = RenderData(vergleichToText, vergleichToSummarizedText, comparisonCounts)
            };
        }

        private static TotalComparisonCount DetermineTotalComparisonCount(this IEnumerable<RisikoLegende> risks, RiskExportSettings settings)
        {
            // Example: rows with comparisons A, A, B and NichtBeurteilt give A=2, B=1 and
            // NichtBeurteilt=1, plus zero entries for any other enum values. ToArray makes the
            // lazy completion iterator run once, since rawContents is enumerated again for the
            // total and for the filter.
            var rawContents = risks.GroupBy(rl => rl.VersicherungSollIstVergleich)
                                   .Select(g => new ComparisonCount {Comparison = g.Key, Count = g.Count()})
                                   .CompleteWithMissingComparisions()
                                   .ToArray();
            // The total spans all rows, including excluded and unassessed ones, and later sizes
            // the remainder.
            var rawTotal = rawContents.Aggregate(0, (s, n) => s + n.Count);
            // The seed starts with an empty sequence and a zero count. Each step builds a new
            // instance with the entry appended and its count added. If every value is filtered
            // out, the result stays empty with Count 0.
            var contents = rawContents.Where(FilterExcludedComparisons(settings)).Aggregate(new TotalComparisonCount(), (s, n) => new TotalComparisonCount
            {
                Comparisons = s.Comparisons.Append(n),
                Count = s.Count + n.Count
            });
            // This must follow the aggregation, because the remainder is rawTotal minus the rows
            // already counted.
            contents.Comparisons = AppendRemainingCount(contents, rawTotal, settings);
            return contents;
        }

        /// <summary>
        /// Continuing the example with B excluded, the counted rows are A=2, so the appended
        /// NichtBeurteilt entry gets 4 - 2 = 2, holding the excluded B row and the originally
        /// unassessed one. When NichtBeurteilt itself is excluded, no remainder entry is added.
        /// </summary>
        private static IEnumerable<ComparisonCount> AppendRemainingCount(TotalComparisonCount contents, int total, RiskExportSettings settings)
        {
            if (settings.ExcludedComparisons().Contains(VersicherungSollIstVergleich.NichtBeurteilt))
            {
                return contents.Comparisons;
            }
            return contents.Comparisons.Append(new ComparisonCount
            {
                Comparison = VersicherungSollIstVergleich.NichtBeurteilt,
                Count = total - contents.Count
            });
        }

        /// <summary>
        /// Returns two headline cells: the localized section title and the summary text, formatted
        /// with the counted number of risks as {0}.
        /// </summary>
        private static SollUndIstHeadline RenderHeadline(Localize localize, int risksTotal)
        {
            var headline = localize("Risikoreport.Versicherung.SollIstVergleich");
            var format = localize("Vers.SollIstVergleich.Zusammenfassung.Text");
            return new SollUndIstHeadline
            {
                Cells = new[] {headline, string.Format(format, risksTotal)}
            };
        }

        private static SollUndIstData[] RenderData(SollUndIstBuilder.VergleichToText vergleichToText, VergleichToSummarizedText vergleichToSummarizedText, ComparisonCount[] comparisons)
        {
            // Output follows the comparison sequence: values in order of first appearance among
            // the rows, then the zero-count values, then the NichtBeurteilt remainder.
            return comparisons.Select(cc => new SollUndIstData
                              {
                                  Comparison = cc.Comparison,
                                  Cells = new[] {vergleichToText(cc.Comparison), string.Format(vergleichToSummarizedText(cc.Comparison), cc.Count)}
                              })
                              .ToArray();
        }

        private static System.Func<ComparisonCount, bool> FilterExcludedComparisons(RiskExportSettings settings)
        {
            var excluded = new HashSet<VersicherungSollIstVergleich>(settings.ExcludedComparisons());
            // NichtBeurteilt is removed here in every case, because AppendRemainingCount adds it
            // back as the remainder entry.
            return cc => !excluded.Contains(cc.Comparison) && cc.Comparison != VersicherungSollIstVergleich.NichtBeurteilt;
        }

        private static IEnumerable<ComparisonCount> CompleteWithMissingComparisions(this IEnumerable<ComparisonCount> source)
        {
            // Starts from every enum value and removes each one seen in the source. The leftovers
            // are emitted with Count 0 only after the source loop ends, so all removals finish
            // before the second loop reads the set.
            var allComparisons = new HashSet<VersicherungSollIstVergleich>(Enum.GetValues(typeof(VersicherungSollIstVergleich)).OfType<VersicherungSollIstVergleich>());
            foreach (var s in source)
            {
                allComparisons.Remove(s.Comparison);
                yield return s;
            }
            foreach (var comparisonCount in allComparisons.Select(v => new ComparisonCount
            {
                Comparison = v,
                Count = 0
            }))
            {
                yield return comparisonCount;
            }
        }

        /// <summary>
        /// Accumulator for the aggregation, holding the kept entries and the sum of their counts.
        /// </summary>
        private class TotalComparisonCount
        {
            public TotalComparisonCount()
            {
                Comparisons = Enumerable.Empty<ComparisonCount>();
            }

            public IEnumerable<ComparisonCount> Comparisons { get; set; }

            public int Count { get; set; }
        }

        private class ComparisonCount
        {
            public VersicherungSollIstVergleich Comparison { get; set; }

            public int Count { get; set; }
        }
    }
}
