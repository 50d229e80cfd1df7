/*
 * Builds a small in-memory document and checks what the business layer offers to the findings and
 * histogram-compare views. Env feeds three results from R and three alternative definitions into a
 * DocEnvironment. The tests then read the result picker, the label-grouped alternative picker, the
 * actual-years array and the Helper scale-break list.
 */
using System.Linq;
using Evdavik.DropZone;
using Evdavik.Framework.Snapshot;
using Evdavik.Sim;
using SimBuisnessLayer;
using Xunit;

namespace StratNav.Tests
{
    // The WPF view models of 011 (FindingsData, HistogramCompare, Trend charts) need
    // PresentationFramework, which Mono lacks; these tests run the business-layer parts they read.
    public class WpfViewModelTests
    {
        /// <summary>
        /// With histogram true, the result gets a one-cluster histogram. The picker test depends on
        /// which results carry one.
        /// </summary>
        static Result R(string name, int alt, bool histogram)
        {
            var r = new Result(new ResultName(name, 0, alt));
            if (histogram)
                r.Histogram = new histogram { cluster = new[] { new histogramcluster(1, 0, 1) } };
            return r;
        }

        static DocEnvironment Env()
        {
            var findings = new Findings();
            // "EBIT" and "ebit" differ only in case and alternative, and "Umsatz" has no
            // histogram. From these three, the picker is expected to list only "EBIT".
            foreach (var r in new[] { R("EBIT", 0, true), R("ebit", 1, true), R("Umsatz", 1, false) })
                findings.Result.Add(r.Name, r);
            // Nr 0 and 1 share a label but differ in periodicity. Grouping by label should
            // therefore give two groups, the first holding both.
            var defs = new AlternativeDefinitions
            {
                Definitions = new[]
                {
                    new AlternativeDefinition { Nr = 0, Label = "Ohne Massnahmen", Periodicity = MonthlyTimeSpan.Year },
                    new AlternativeDefinition { Nr = 1, Label = "Ohne Massnahmen", Periodicity = MonthlyTimeSpan.Month },
                    new AlternativeDefinition { Nr = 2, Label = "Plan B", Periodicity = MonthlyTimeSpan.Year },
                }
            };
            return new DocEnvironment(new Document { Findings = findings, Alternatives = defs });
        }

        [Fact]
        public void FindingsPickers_OfferHistogramResultsAndAlternativesByLabel()
        {
            var env = Env();
            Assert.Equal(new[] { "EBIT" }, env.ergebnisList.Select(x => x.Key));
            var groups = new SimBuisnessLayer.RangeCompare.RangeCompare(env).getAlternatives().ToList();
            Assert.Equal(new[] { "Ohne Massnahmen", "Plan B" }, groups.Select(g => g.Key));
            Assert.Equal(new[] { 0, 1 }, groups[0].alternatives.Select(a => a.Nr));
            Assert.Equal(0, env.istjahre.Length);
        }

        [Fact]
        public void HistogramCompare_ScaleBreakBelowOutlier()
        {
            // For {3, 40, 1, 2} the expected list is 1, 2, 3, the values below 40. Input already
            // in increasing order is expected to give an empty list.
            Assert.Equal(new double[] { 1, 2, 3 }, Helper.IncreasingMontonicallyList(new double[] { 3, 40, 1, 2 }));
            Assert.Empty(Helper.IncreasingMontonicallyList(new double[] { 1, 2, 3 }));
        }
    }
}
