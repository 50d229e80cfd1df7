/*
 * A table cell whose content is a flow-layout document, measured in Render and drawn in DrawCell.
 * Render lays the document out and widens the column to fit. DrawCell then draws it at the aligned
 * inner position.
 */
using Evdavik.FlowLayoutDoc;
using System.Collections.Generic;

namespace norlebex.UWert.Reports {
  public class FormulaCell : Evdavik.Elements.Table.TableCell {
    private readonly FlowLayoutDocument m_doc;

    public FormulaCell(FlowLayoutDocument doc) {
      this.m_doc = doc;
    }

    /// <summary>
    /// The document is reset and laid out again on every call. An empty document gives Size.Empty.
    /// Otherwise the size is the document size plus padding: a 100×20 document with 4 padding on
    /// each side gives 108×28. The column's realwidth only grows, to the largest width seen.
    /// </summary>
    public override System.Drawing.Size Render(System.Drawing.Graphics g, Evdavik.Elements.Table.TableColumnWidth width) {
      try {
        m_doc.Reset();
        m_doc.Layout(new FlowLayout(g, 0, false));
        if ((m_doc as List<FlowParagraph>).Count == 0) {
          this.size = System.Drawing.Size.Empty;
        } else {
          this.size = m_doc.Size.ToSize() + new System.Drawing.Size(this.LeftPadding + this.RightPadding, this.TopPadding + this.BottomPadding);
        }
        width.realwidth = System.Math.Max(width.realwidth, this.size.Width);
      } catch (System.Exception) {
        throw;
      }
      return size;
    }

    public override void DrawCell(Evdavik.Elements.Table.TableCellDraw tcd) {
      base.DrawCell(tcd);
      System.Drawing.PointF p = tcd.AlignedInnerPosition(m_doc.Size);
      // Shifts the origin so the document draws at the aligned position, then shifts it back so
      // later drawing on tcd.graphics is unaffected.
      tcd.graphics.TranslateTransform(p.X, p.Y);
      this.m_doc.Draw(tcd.graphics);
      tcd.graphics.TranslateTransform(-p.X, -p.Y);
    }
  }
}
