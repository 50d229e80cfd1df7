/*
 * Lays out strategies as a three-column table, with two text columns separated by a 20-unit gap.
 * Strategies are placed in pairs, and each pair takes a title row and a text row. SetData must run
 * before RenderTable, which throws while no array is set. The stored array is the caller's own,
 * and RenderTable sorts it in place by text length.
 */
namespace norlebex.FRegeln {
    using Evdavik.Elements.Table;
    using Evdavik.Render;
    using System;
    using System.Drawing;
    
    public class RenderFaustregelnEmpfehlung : TableRenderInfo {
        
        private Strategie[] strategien;
        
        public RenderFaustregelnEmpfehlung() {
        }
        
        public override void RenderTable(RenderLayoutArgs r) {
            if ((strategien == null)) {
                throw new System.ArgumentNullException("RenderFaustregelnempfehlung-data");
            }
            this.table = new TableDef();
            // Each side column is half the page width minus 10, rounded; with the 20-wide middle
            // column the three add up to the page width, e.g. a 600-wide page gives 290 + 20 +
            // 290.
            this.table.Columns[0].fixedwidth = ((int)(Math.Round((double)(((r.pagewidth / 2F) 
                                - 10F)))));
            this.table.Columns[1].fixedwidth = 20;
            this.table.Columns[2].fixedwidth = ((int)(Math.Round((double)(((r.pagewidth / 2F) 
                                - 10F)))));
            this.table.CellPadding = 4;
            TableRow row;
            // The spanning heading row is added only when printing.
            if ((r.printing == true)) {
                row = this.table.AddRow(new TableRow());
                row.CopyProperties(TableStyles.Header);
                row.AddCell("Handlungsempfehlungen", false).colspan = 3;
                row.isheader = true;
            }
            if ((strategien.Length > 0)) {
                // Sorts the caller's array itself, because SetData keeps the reference;
                // Strategie.CompareTo puts shorter texts first.
                Array.Sort<Strategie>(strategien);
                int i = 0;
                // One pass per pair, (Length - 1) / 2 + 1 passes in all; with 5 strategies i runs
                // 0 to 2 and the last pass holds index 4 alone.
                for (i = 0; (i <= ((strategien.Length - 1) / 2)); i++) {
                    row = this.table.AddRow();
                    row.keeptogether = true;
                    row.bold = true;
                    row.AddCell(strategien[(2 
                                    * i)].title.Trim(), false).brush = Brushes.LightGray;
                    row.AddCell();
                    // True when index 2i + 1 exists; for 5 strategies at i = 2 the test 6 <= 5
                    // fails and an empty cell fills the right column.
                    if (((2 
                                * (i + 1)) 
                                <= strategien.Length)) {
                        row.AddCell(strategien[((2 * i) 
                                        + 1)].title.Trim(), false).brush = Brushes.LightGray;
                    }
                    else {
                        row.AddCell();
                    }
                    row = this.table.AddRow();
                    row.AddCell(strategien[(2 * i)].text.Trim(), false);
                    row.AddCell();
                    if (((2 
                                * (i + 1)) 
                                <= strategien.Length)) {
                        row.AddCell(strategien[((2 * i) 
                                        + 1)].text.Trim(), false);
                    }
                    else {
                        row.AddCell();
                    }
                    // Padding below each text row separates one pair from the next.
                    row.BottomPadding = 8;
                }
            }
            this.table.BoxFrame = new Pen(TableStyles.OuterFrameColor, 2);
            this.table.Render(r.g);
        }
        
        public void SetData(ref Strategie[] strategien) {
            this.strategien = strategien;
        }
    }
}
