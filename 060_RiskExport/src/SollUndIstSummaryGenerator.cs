/*
 * Renders a Soll/Ist summary as a two-column Word table. The headline row comes first, followed by
 * each data row in order. Headline cells get headline cell, paragraph and run properties, while
 * data cells are formatted by the row's comparison value. For every listed value except Leer, the
 * first cell is shaded and coloured according to that value and the other cells stay white; Leer
 * rows are white throughout. Any unlisted comparison value throws.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Wordprocessing;
using RiskExport.Model;
using RiskExport.WordGenerator;
using teldarel.data;

namespace RiskExport
{
    internal class SollUndIstSummaryGenerator
    {
        public static IEnumerable<OpenXmlElement> GenerateSollUndIstSummary(SollUndIstSummary summary)
        {
            var columns = new[] { 2535, 9000 };
            var tableProperties = WTable.GenerateTableProperties("StrategienavigatorSoll-IstTabelle", columns);
            var rows = Enumerate(summary)
                .Select(r =>
                {
                    // A row that is neither a headline nor data keeps this empty array and renders
                    // as a row without cells.
                    var cells = Enumerable.Empty<TableCell>().ToArray();
                    if (r is SollUndIstHeadline headline)
                    {
                        cells = RenderHeadline(columns, headline);
                    }

                    if (r is SollUndIstData data)
                    {
                        cells = RenderData(columns, data);
                    }

                    return WTable.GenerateTableRow(cells);
                })
                .ToArray();

            yield return WTable.
                GenerateTable(
                    tableProperties,
                    WTable.GenerateTableGrid(columns),
                    rows);
        }

        /// <summary>
        /// Headline cell i uses width columns[i], so a headline with more than two cells throws
        /// IndexOutOfRangeException.
        /// </summary>
        private static TableCell[] RenderHeadline(int[] columns, SollUndIstHeadline headline) =>
            headline
                .Cells
                .Select((s, i) =>
                {
                    var cellProperties = WTable.GenerateTableCellPropertiesHeadline(columns[i]);
                    var paraProperties = WTable.GenerateParagraphPropertiesHeadline(JustificationValues.Left);
                    var runProperties = WTable.GenerateRunPropertiesHeadline();
                    var paragraph = WTable.GenerateParagraph(paraProperties, WTable.GenerateRun(runProperties, new Text(s)));
                    return WTable.GenerateTableCell(cellProperties, paragraph);
                })
                .ToArray();


        /// <summary>
        /// Leer rows use white shading and plain runs for every cell; all other listed values
        /// colour only the first cell.
        /// </summary>
        private static TableCell[] RenderData(int[] columns, SollUndIstData data) =>
            data.Comparison switch
            {
                VersicherungSollIstVergleich.Leer => data.Cells
                    .Select((s, i) =>
                        {
                            var shading = WTable.GeneratePlaingShading("FFFFFF");
                            var runProperties = WTable.GenerateRunPropertiesData(null);
                            // The first cell takes the first width and each later cell takes all
                            // remaining widths. With two widths this equals columns[i], but unlike
                            // the other branch, extra cells do not throw.
                            var cellProperties =
                                WTable.GenerateTableCellPropertiesData(shading,
                                    i == 0
                                        ? columns.Take(1).ToArray()
                                        : columns.Skip(1).ToArray());
                            var paraProperties = WTable.GenerateParagraphPropertiesData(JustificationValues.Left);
                            var run = WTable.GenerateRun(runProperties, new Text(s));
                            var paragraph = WTable.GenerateParagraph(paraProperties, run);
                            return WTable.GenerateTableCell(cellProperties, paragraph);
                        })
                        .ToArray(),
                VersicherungSollIstVergleich.Übereinstimmung or
                    VersicherungSollIstVergleich.RisikokostenPrüfen or
                    VersicherungSollIstVergleich.ZukünftigeÜberdeckung or
                    VersicherungSollIstVergleich.Deckungslücke or
                    VersicherungSollIstVergleich.Überversicherung or
                    VersicherungSollIstVergleich.AktuelleDeckungslücke => data.Cells
                        .Select((s, i) =>
                            {
                                Shading shading;
                                RunProperties runProperties;
                                // The comparison value supplies the first cell's shading and text
                                // colour; the remaining cells stay white and uncoloured.
                                if (i == 0)
                                {
                                    shading = data.Comparison.ToShading();
                                    runProperties = WTable.GenerateRunPropertiesData(data.Comparison.ToColor());
                                }
                                else
                                {
                                    shading = WTable.GeneratePlaingShading("FFFFFF");
                                    runProperties = WTable.GenerateRunPropertiesData(null);
                                }
                                // This indexes columns directly, so more than two cells in a
                                // non-Leer row throws IndexOutOfRangeException.
                                var cellProperties = WTable.GenerateTableCellPropertiesData(shading, columns[i]);
                                var paraProperties = WTable.GenerateParagraphPropertiesData(JustificationValues.Left);
                                var run = WTable.GenerateRun(runProperties, new Text(s));
                                var paragraph = WTable.GenerateParagraph(paraProperties, run);
                                return WTable.GenerateTableCell(cellProperties, paragraph);
                            })
                            .ToArray(),
                _ => throw new ArgumentOutOfRangeException(nameof(data.Comparison), data.Comparison, "")
            };

        /// <summary>
        /// Yields the headline before the data rows and keeps their order, so the table's first row
        /// is always the headline.
        /// </summary>
        private static IEnumerable<SollUndIstRow> Enumerate(SollUndIstSummary summary)
        {
            yield return summary.Headline;
            foreach (var data in summary.Data)
                yield return data;
        }
    }
}
