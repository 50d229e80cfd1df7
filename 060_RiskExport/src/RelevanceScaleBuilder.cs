/*
 * Builds the export model of the document's risk relevance scale. The base part holds a localized
 * label and the reference value, which is the relevance basis followed by the amount formatted in
 * the document currency. The data part has five rows for relevance levels 1 to 5. Consecutive
 * limits from the relevance settings bound each level, shown both as percentages and as amounts of
 * the reference value.
 */
using RiskExport.Model;
using Evdavik.Documents;
using teldarel.data;
using norlebex.Risiken;
using norlebex.Risiken.data;
using Evdavik;
using Evdavik.Services;
// using norlebex.Aggr;
using Evdavik.Formatting;
using static Evdavik.Formatting.NumberFormatExtension;

namespace RiskExport
{
    internal static class RelevanceScaleBuilder
    {
        public static RelevanceScale PrepareRelevanceScale(Localize localize, IDocument document)
        {
            var currencyFormat = document.Currency();
            var relevanz = document.Get(RI.Risikorelevanz);
            var textService = new RisikoRelevanzTextService(relevanz);
            // Headline and row cells share the order level, percent, amount, text, because the
            // generator removes the percent column by position.
            return new RelevanceScale
            {
                RelevanceScaleBase = new RelevanceScaleBase
                {
                    BaseSize = localize("Relevanzskala.Basisgroesse"),
                    ReferenceValue = relevanz.basis + " " + currencyFormat.Format(relevanz.wert, false)
                },
                RelevanceScaleData = new RelevanceScaleData
                {
                    Headline = new[]
                    {
                        localize("Relevanzskala.Relevanz"),
                        localize("Relevanzskala.percent"),
                        string.Format(localize("Relevanzskala.currency"), currencyFormat.text()),
                        localize("Relevanzskala.Auspraegung"),
                    },
                    Rows = new[]
                    {
                        BuildRelevanceScaleDataRow(localize, 1, 0, relevanz.limit12, relevanz.wert, textService.RelevanzText(new relevanz(1))),
                        BuildRelevanceScaleDataRow(localize, 2, relevanz.limit12, relevanz.limit23, relevanz.wert, textService.RelevanzText(new relevanz(2))),
                        BuildRelevanceScaleDataRow(localize, 3, relevanz.limit23, relevanz.limit34, relevanz.wert, textService.RelevanzText(new relevanz(3))),
                        BuildRelevanceScaleDataRow(localize, 4, relevanz.limit34, relevanz.limit45, relevanz.wert, textService.RelevanzText(new relevanz(4))),
                        BuildRelevanceScaleDataRow(localize, 5, relevanz.limit45, 0, relevanz.wert, textService.RelevanzText(new relevanz(5))),
                    }
                }
            };
        }

        /// <summary>
        /// A row shows a range only when lowerlimit &lt; upperlimit. Otherwise, as for level 5
        /// whose upper limit is passed as 0, it shows only "&gt;lower". Example: limits 0.1 and
        /// 0.25 with wert 200000 give "10% X 25%" and "20,000 X 50,000", where X is the localized
        /// separator. Percentages are rounded to whole numbers, and group separators follow the
        /// current culture.
        /// </summary>
        private static RelevanceScaleDataRow BuildRelevanceScaleDataRow(Localize localize, int index, double lowerlimit, double upperlimit, double wert, string text)
            => lowerlimit < upperlimit
                ? new RelevanceScaleDataRow
                {
                    // start <= x < end
                    Cells = new[]
                    {
                        index.ToString(),
                        string.Format("{0:0.}% {2} {1:0.}%", lowerlimit * 100, upperlimit * 100, localize("Relevanzskala.bis")),
                        string.Format("{0:#,##0} {2} {1:#,##0}", wert * lowerlimit, wert * upperlimit, localize("Relevanzskala.bis")),
                        text
                    }
                }
                : new RelevanceScaleDataRow
                {
                    Cells = new[]
                    {
                        index.ToString(),
                        string.Format(">{0:0.}%", lowerlimit * 100),
                        string.Format(">{0:#,##0}", wert * lowerlimit),
                        text
                    }
                };
    }
}
