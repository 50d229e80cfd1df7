/*
 * Renders a relevance scale model as a single Word table. PercentColumnVisible decides both the
 * column widths and whether the percent column (logical index 1) appears. Rows come in a fixed
 * order: an optional base row, then a headline row, then one row per data row. Each cell takes its
 * width from the columns array by its position among the visible cells.
 */
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Wordprocessing;
using RiskExport.Model;
using RiskExport.WordGenerator;
using System.Collections.Generic;
using System.Linq;

namespace RiskExport
{
    internal static class RelevanceScaleGenerator
    {
        public static IEnumerable<OpenXmlElement> GenerateRelevanceScale(RelevanceScale relevanceScale)
        {
            // Both width sets total 12000, so hiding the percent column keeps the table width and
            // gives its 2750 to the last column (5000 + 2750 = 7750).
            var columns = relevanceScale.RelevanceScaleData.PercentColumnVisible
                ? new[] { 1500, 2750, 2750, 5000 }
                : new[] { 1500, 2750, 7750 };

            yield return WTable.GenerateTable(
                GenerateTableProperties("StrategienavigatorRelevanzskalaTabelle"),
                WTable.GenerateTableGrid(columns),
                GenerateRows(columns, relevanceScale).ToArray());
        }

        private static IEnumerable<TableRow> GenerateRows(int[] columns, RelevanceScale relevanceScale)
        {
            if (relevanceScale.RelevanceScaleBase.Visible)
            {
                yield return RenderRelevanceScaleBase(columns, relevanceScale.RelevanceScaleBase);
            }

            foreach (var row in RenderRelevanceScaleData(columns, relevanceScale))
            {
                yield return row;
            }
        }

        /// <summary>
        /// The value cell receives all widths after the first so it covers the rest of the row; for
        /// example, with four columns it gets 2750, 2750 and 5000.
        /// </summary>
        private static TableRow RenderRelevanceScaleBase(int[] columns, RelevanceScaleBase relevanceScaleBase)
            => WTable.GenerateTableRow(
                WTable.GenerateTableCell(
                    WTable.GenerateTableCellPropertiesData(null, columns.First()),
                    WTable.GenerateParagraph(new ParagraphProperties(), relevanceScaleBase.BaseSize)),
                WTable.GenerateTableCell(
                    WTable.GenerateTableCellPropertiesData(null, columns.Skip(1).ToArray()),
                    WTable.GenerateParagraph(new ParagraphProperties(), relevanceScaleBase.ReferenceValue)));

        private static IEnumerable<TableRow> RenderRelevanceScaleData(int[] columns, RelevanceScale relevanceScale)
        {
            // These are positions into the four logical cells. For example, with the percent
            // column hidden, [level, percent, amount, text] becomes [level, amount, text], lining
            // up with the three widths.
            var visibleColumns = relevanceScale.RelevanceScaleData.PercentColumnVisible
                ? new[] { 0, 1, 2, 3 }
                : new[] { 0, 2, 3 };

            // Headline
            yield return RenderHeadlineRow(
                columns,
                relevanceScale.RelevanceScaleBase.Visible,
                relevanceScale.RelevanceScaleData.Headline.Columns(visibleColumns).ToArray());

            // Data rows
            foreach (var row in relevanceScale.RelevanceScaleData.Rows)
            {
                yield return RenderRow(
                    columns,
                    row.Cells.Columns(visibleColumns).ToArray());
            }
        }

        /// <summary>
        /// Headline cells are centered and styled only when the base row is shown. paraProps is
        /// invoked once per cell so each paragraph gets its own properties object, since an Open
        /// XML element can have only one parent.
        /// </summary>
        private static TableRow RenderHeadlineRow(int[] columns, bool useStyledParagraph, string[] cells)
        {
            var paraProps = useStyledParagraph
                ? () => StyledParagraph(new Justification
                {
                    Val = JustificationValues.Center
                })
                : new System.Func<ParagraphProperties>(() => new ParagraphProperties());

            return WTable.GenerateTableRow(cells.Select((s, i) =>
                WTable.GenerateTableCell(
                    WTable.GenerateTableCellPropertiesData(null, columns[i]),
                    WTable.GenerateParagraph(
                        paraProps(),
                        s))).ToArray());
        }

        /// <summary>
        /// Only the last cell, the descriptive text, is explicitly left-justified. Cell i takes
        /// width columns[i], so a row must not have more cells than there are widths.
        /// </summary>
        private static TableRow RenderRow(int[] columns, string[] cells)
        {
            ParagraphProperties paragraphProps(int i) => i == cells.Length - 1
                ? new ParagraphProperties { Justification = new Justification { Val = JustificationValues.Left } }
                : new ParagraphProperties();

            return WTable.GenerateTableRow(cells.Select((s, i) =>
                WTable.GenerateTableCell(
                    WTable.GenerateTableCellPropertiesData(null, columns[i]),
                    WTable.GenerateParagraph(
                        paragraphProps(i),
                        s))).ToArray());
        }

        private static TableProperties GenerateTableProperties(string styleId)
            => new TableProperties
            {
                TableStyle = new TableStyle { Val = styleId }
            };


        private static ParagraphProperties StyledParagraph(Justification justification)
            => new()
            {
                ParagraphStyleId = new ParagraphStyleId { Val = "RisikonavigatorRisikoberschrift" },
                Justification = justification,
            };

        /// <summary>
        /// Keeps the cells whose position is in the index set, in source order regardless of the
        /// order of the indexes; duplicate or out-of-range indexes have no effect.
        /// </summary>
        private static IEnumerable<string> Columns(this IEnumerable<string> source, params int[] columnIndizes)
        {
            var indizes = new HashSet<int>(columnIndizes);
            return source
                .Select((c, i) => new { Cell = c, Index = i })
                .Where(x => indizes.Contains(x.Index))
                .Select(x => x.Cell);
        }
    }
}
