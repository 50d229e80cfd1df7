/*
 * Draws a five-by-five rating matrix as a table. One rating part labels the columns and the other
 * labels the rows, and each cell shows the matrix label for that pair. The two parts' ToLine
 * values pick which column header and which row header get a yellow background. When both values
 * are positive, the cell where they meet is coloured green. SetData must supply all three values
 * before RenderTable runs.
 */
using Evdavik.Elements.Table;
using Evdavik.Services;
using System.Drawing;


namespace norlebex.gesamtrating
{
    public class RenderGesamtratingTabelle : Evdavik.Render.TableRenderInfo
    {
        private IRatingPart line = null;
        private IRatingPart columns = null;
        private teldarel.data.RatingMatrix matrix;
        public RenderGesamtratingTabelle()
        {
            HorzCenterOnPage = true;
            padding.Top = 40;
            padding.Bottom = 40;
        }

        public override void RenderTable(Evdavik.Render.RenderLayoutArgs r)
        {
            table = new TableDef();
            table.align = ContentAlignment.MiddleCenter;
            var ls = Evdavik.Central.Instance.Translator();

            // An empty row of at least 25 units serves as top spacing, and the matching row at the
            // end does the same at the bottom.
            var row = table.AddRow();
            row.minheight = 25;

            // The empty corner cell sits above the row labels. The columns part's label spans the
            // five matrix columns.
            row = table.AddRow();
            row.AddCell().RightFrame = Pens.Black;
            var cell = row.AddCell(columns.Label);
            cell.colspan = 5;
            cell.TopPadding = 5;

            row = table.AddRow();
            row.BottomFrame = Pens.Black;
            row.CellPadding = 5;
            row.AddCell(line.Label).RightFrame = Pens.Black;

            // The values are compared with the 1-based header numbers. For example, col 3 with lin
            // 2 colours column header "3" and row header "2" yellow, and colours matrix[2, 1]
            // green.
            var col = columns.ToLine();
            var lin = line.ToLine();
            for (int i = 1; i <= 5; i++)
            {
                cell = row.AddCell(i.ToString());
                if (col == i)
                    cell.brush = Brushes.LightGoldenrodYellow;
            }

            for (int l = 0; l <= 4; l++)
            {
                row = table.AddRow();
                cell = row.AddCell((l + 1).ToString());
                cell.RightFrame = Pens.Black;
                if (lin == l + 1)
                    cell.brush = Brushes.LightGoldenrodYellow;
                for (int c = 0; c <= 4; c++)
                {
                    // The matrix is indexed as [column, line], so c runs across and l runs down.
                    cell = row.AddCell(matrix[c, l].label);
                    cell.align = ContentAlignment.MiddleCenter;
                    if (lin > 0 && col > 0 && c + 1 == col && l + 1 == lin)
                        cell.brush = Brushes.LightGreen;
                }
            }
            row = table.AddRow();
            row.minheight = 25;

            // Only the five matrix columns get a fixed width; column 0, which holds the row
            // labels, stays free.
            table.Columns[1].fixedwidth = 100;
            table.Columns[2].fixedwidth = 100;
            table.Columns[3].fixedwidth = 100;
            table.Columns[4].fixedwidth = 100;
            table.Columns[5].fixedwidth = 100;

            table.KeepAllTogether();
            table.Render(r.g);
        }

        public void SetData(IRatingPart line, IRatingPart columns, teldarel.data.RatingMatrix matrix)
        {
            this.line = line;
            this.columns = columns;
            this.matrix = matrix;
        }

    }
}
