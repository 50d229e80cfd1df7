/*
 * Builds Word tables with the Open XML SDK in layers: table properties and a grid from the column
 * widths in twips (dxa), rows of cells, and the cells' paragraphs and runs. Data cells and data
 * runs get Arial at 10 pt, while headline parts stay bare. A cell lists the widths of the grid
 * columns it covers: their sum becomes its width and their count becomes its span. The column
 * array given to GenerateTableProperties and to GenerateTableGrid should be the same, so that the
 * table width matches the grid total.
 */
using DocumentFormat.OpenXml;
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using DocumentFormat.OpenXml.Wordprocessing;

namespace RiskExport.WordGenerator
{
    static class WTable
    {
        /// <summary>
        /// Used as the shading pattern colour, so only the fill colour shows.
        /// </summary>
        const string Auto = "auto";

        /// <summary>
        /// Properties and grid go in through the constructor so they come before the rows, as the
        /// table schema requires.
        /// </summary>
        public static Table GenerateTable(TableProperties properties, TableGrid grid, params TableRow[] rows)
        {
            var table = new Table(properties, grid);
            table.Append(rows);
            return table;
        }

        /// <summary>
        /// The width is the sum of the columns, so {2000, 3000, 4000} gives "9000" dxa, and an
        /// empty array gives "0". Fixed layout makes Word use these widths and not resize to the
        /// content. A table style element is written only when tableStyleId is not null.
        /// </summary>
        public static TableProperties GenerateTableProperties(string tableStyleId, int[] columns)
        {
            var tableWidth = new TableWidth
            {
                Width = columns.Sum().ToString(CultureInfo.InvariantCulture),
                Type = TableWidthUnitValues.Dxa,
            };

            var tableProperties = new TableProperties
            {
                TableStyle = tableStyleId != null ? new TableStyle { Val = tableStyleId } : null,
                TableLayout = new TableLayout { Type = TableLayoutValues.Fixed },
                TableLook = new TableLook { FirstRow = true, LastColumn = true },
                TableWidth = tableWidth,
            };

            return tableProperties;
        }

        /// <summary>
        /// One GridColumn is made for each width, in the given order. The cells' gridSpan values
        /// count these columns.
        /// </summary>
        public static TableGrid GenerateTableGrid(params int[] columnWidths)
        {
            return new TableGrid(columnWidths.Select(w => new GridColumn { Width = w.ToString(CultureInfo.InvariantCulture), }));
        }

        public static TableRow GenerateTableRow(params TableCell[] cells)
        {
            var row = new TableRow();
            row.Append(cells);
            return row;
        }

        public static TableRowProperties GenerateTableRowProperties()
        {
            return new TableRowProperties();
        }

        /// <summary>
        /// properties may be null, which leaves the cell without a properties element.
        /// </summary>
        public static TableCell GenerateTableCell(TableCellProperties properties, params Paragraph[] paragraphs)
        {
            var cell = new TableCell(paragraphs)
            {
                TableCellProperties = properties
            };

            return cell;
        }

        /// <summary>
        /// The Clear pattern with an automatic colour shows only the fill, which is passed through
        /// unchanged.
        /// </summary>
        public static Shading GeneratePlaingShading(string fill)
        {
            var shading = new Shading
            {
                Val = ShadingPatternValues.Clear,
                Color = Auto,
                Fill = fill,
            };
            return shading;
        }
        /// <summary>
        /// Headline cells get a width and a span but no shading and no HideMark, unlike data cells.
        /// </summary>
        public static TableCellProperties GenerateTableCellPropertiesHeadline(params int[] widths)
        {
            var props = new TableCellProperties
            {
                TableCellWidth = TableCellWidth(widths),
                GridSpan = GridSpan(widths),
            };
            return props;
        }


        /// <summary>
        /// widths holds the widths of the grid columns this cell covers. For example, (1500, 2500)
        /// gives a width of 4000 and a gridSpan of 2.
        /// </summary>
        public static TableCellProperties GenerateTableCellPropertiesData(Shading shading, params int[] widths)
        {
            var props = new TableCellProperties
            {
                Shading = shading,
                HideMark = new HideMark(),
                TableCellWidth = TableCellWidth(widths),
                GridSpan = GridSpan(widths),
            };
            return props;
        }

        /// <summary>
        /// The text is wrapped through GenerateRun(Text), so the run gets empty run properties and
        /// takes its look from the paragraph style.
        /// </summary>
        public static Paragraph GenerateParagraph(ParagraphProperties properties, string text)
        {
            return new Paragraph(GenerateRun(new Text(text)))
            {
                ParagraphProperties = properties
            };
        }

        public static Paragraph GenerateParagraph(ParagraphProperties properties, Run run)
        {
            return new Paragraph(run)
            {
                ParagraphProperties = properties
            };
        }

        /// <summary>
        /// A null justification leaves Justification unset, so the style's or Word's default
        /// alignment applies.
        /// </summary>
        public static ParagraphProperties GenerateParagraphPropertiesHeadline(JustificationValues? justification)
        {
            var props = new ParagraphProperties
            {
                Justification = justification == null
                ? null
                : new Justification { Val = justification.Value },
            };
            return props;
        }


        /// <summary>
        /// The mark is set to Arial at size "20" half-points, which is 10 pt. This formats only the
        /// paragraph mark, so text runs need GenerateRunPropertiesData to match.
        /// </summary>
        public static ParagraphProperties GenerateParagraphPropertiesData(JustificationValues? justification)
        {
            var props = new ParagraphProperties
            {
                ParagraphMarkRunProperties = new ParagraphMarkRunProperties(
                    new RunFonts
                    {
                        Ascii = "Arial",
                        HighAnsi = "Arial",
                        ComplexScript = "Arial"
                    },
                    new FontSize
                    {
                        Val = "20"
                    },
                    new FontSizeComplexScript
                    {
                        Val = "20"
                    }),
                Justification = justification == null
                ? null
                : new Justification { Val = justification.Value },
            };
            return props;
        }

        /// <summary>
        /// runProperties may be null, which gives a run with no properties element.
        /// </summary>
        public static Run GenerateRun(RunProperties runProperties, Text text)
        {
            var run = new Run(text)
            {
                RunProperties = runProperties,

            };
            return run;
        }

        public static Run GenerateRun(Text text)
        {
            var run = new Run(text)
            {
                RunProperties = new RunProperties(),
            };
            return run;
        }

        public static RunProperties GenerateRunPropertiesHeadline()
        {
            return new RunProperties();
        }

        /// <summary>
        /// Gives the same Arial 10 pt as GenerateParagraphPropertiesData, plus the colour that was
        /// passed in. A null color leaves the colour unset.
        /// </summary>
        public static RunProperties GenerateRunPropertiesData(Color color)
        {
            var runProperties = new RunProperties(
                new RunFonts
                {
                    Ascii = "Arial",
                    HighAnsi = "Arial",
                    ComplexScript = "Arial"
                },
                new FontSize { Val = "20" },
                new FontSizeComplexScript { Val = "20" })
            {
                Color = color,
            };
            return runProperties;
        }

        /// <summary>
        /// Sums the covered column widths, so (1500, 2500) gives "4000" dxa.
        /// </summary>
        private static TableCellWidth TableCellWidth(params int[] widths)
        {
            var tableCellWidth = new TableCellWidth
            {
                Width = widths.Sum().ToString(CultureInfo.InvariantCulture),
                Type = TableWidthUnitValues.Dxa,
            };

            return tableCellWidth;
        }

        /// <summary>
        /// One width means the cell covers one grid column, so no gridSpan is written. Two or more
        /// widths give a span equal to the count, and an empty array gives a span of 0.
        /// </summary>
        private static GridSpan GridSpan(params int[] widths)
        {
            return widths.Length == 1
                ? null
                : new GridSpan
                {
                    Val = widths.Length
                };
        }
    }
}
