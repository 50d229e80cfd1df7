/*
 * Builds a landscape table from the data passed to SetData: a title row spanning all item columns,
 * a header row of item names, one row per Beteiligung and a closing row of column totals. SetData
 * must be called before RenderTable, or it throws. Column 0 is shown as text, while every other
 * column is cast to double and formatted by the doc's formatter for that column. The same column
 * index drives the value rows and the sum row, so totals line up under their headers.
 */
namespace norlebex.BeteiligungsControlling
{
    using Evdavik.Elements.Table;
    using Evdavik.Render;
    using System;
    using System.Collections.Generic;
    using System.Drawing;

    public class RenderInput : TableRenderInfo
    {
        private ZalnoliaCtrlData doc;

        public RenderInput()
        {
            base.Landscape = true;
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            List<int> sumColumns;
            if (this.doc == null)
            {
                // A missing doc fails here with a clear message, before any Items access.
                throw new ArgumentNullException("RenderInput-doc");
            }
            this.table = new TableDef();
            TableRow row = this.table.AddRow(new TableRow());
            row.CopyProperties(TableStyles.Header);
            row.AddCell("Beteiligungscontrolling", false).colspan = this.doc.Items.Length;
            row.isheader = true;
            row = this.table.AddRow(new TableRow());
            row.CopyProperties(TableStyles.Header);
            int lastItem = this.doc.Items.Length - 1;
            int index = 0;
            while (index <= lastItem)
            {
                string text = this.doc.Items[index];
                // Spaces become line breaks so that headers of several words stack; for example,
                // "Wert gesamt" is shown on two lines.
                TableCell cell = row.AddCell(text.Replace(" ", "\r\n"), false);
                cell.align = ContentAlignment.MiddleCenter;
                index++;
            }
            row.isheader = true;
            if (this.doc.beteiligungen != null)
            {
                int lastBeteiligung = this.doc.beteiligungen.Length - 1;
                int rowIndex = 0;
                while (rowIndex <= lastBeteiligung)
                {
                    row = this.table.AddRow(new TableRow());
                    int lastColumn = this.doc.Items.Length - 1;
                    int column = 0;
                    while (column <= lastColumn)
                    {
                        double value;
                        TableCell valueCell;
                        // Column 0 goes through ToString, without the numeric cast and formatter
                        // used for the other columns.
                        if (column <= 0)
                        {
                            valueCell = row.AddCell(this.doc.beteiligungen[rowIndex][column, this.doc.extraslist].ToString(), false);
                            valueCell.align = ContentAlignment.TopRight;
                        }
                        else
                        {
                            value = (double)this.doc.beteiligungen[rowIndex][column, this.doc.extraslist];
                            valueCell = row.AddCell(this.doc[column].Format(value, false), false);
                            valueCell.align = ContentAlignment.TopRight;
                        }
                        column++;
                    }
                    rowIndex++;
                }
            }
            // These column indexes are totalled whatever the extras contain.
            sumColumns = new List<int>(new int[] { 1, 2, 3, 4, 5, 7, 8, 9, 13 });
            int idx = 0;
            while (idx < this.doc.extraslist.Count)
            {
                if (this.doc.extraslist[idx].sum)
                {
                    // Extra entry idx sits at item column idx + 15, so a summed extra at index 2
                    // adds column 17 to the totals.
                    sumColumns.Add(idx + 15);
                }
                idx++;
            }
            row = this.table.AddRow();
            row.TopFrame = Pens.Black;
            int lastSumColumn = this.doc.Items.Length - 1;
            int sumColumn = 0;
            // A column outside the sum list still gets an empty cell, so later totals stay under
            // their own headers.
            while (sumColumn <= lastSumColumn)
            {
                if (!sumColumns.Contains(sumColumn))
                {
                    row.AddCell();
                }
                else
                {
                    double sum = 0.0;
                    // With no Beteiligungen the total stays 0.0, and it is still formatted and
                    // shown.
                    if (this.doc.beteiligungen != null)
                    {
                        int lastEntry = this.doc.beteiligungen.Length - 1;
                        int entry = 0;
                        while (entry <= lastEntry)
                        {
                            sum += (double)this.doc.beteiligungen[entry][sumColumn, this.doc.extraslist];
                            entry++;
                        }
                    }
                    TableCell sumCell = row.AddCell(this.doc[sumColumn].Format(sum, false), false);
                    sumCell.align = ContentAlignment.TopRight;
                }
                sumColumn++;
            }
            // The frame and keep-together are applied before Render, and the rendered table is
            // then stretched to the page width.
            TableStyles.DefaultTableFrame(this.table);
            this.table.KeepAllTogether();
            this.table.Render(r.g);
            this.table.usefullwidth(r.g, (int)Math.Round((double)r.pagewidth));
        }

        public void SetData(ZalnoliaCtrlData doc)
        {
            this.doc = doc;
        }
    }
}
