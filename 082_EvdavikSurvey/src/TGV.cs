/*
 * Custom-paints the group title rows of a survey tree grid. The title text is stretched across the
 * choice columns, and the group's weight, total result and per-scale result strings are drawn
 * right-aligned into their own cells. The text colour depends on the row's group level.
 */
using System;
using System.Windows.Forms;
using Evdavik.TGV;
using System.Drawing;

namespace Evdavik.Survey
{
	// fuer grosse Anlagen ist der normale DataGridView ungeeignet, da es keine Gruppierung gibt,
	// also ein Lozenzing von Gruppen. Dieser spezialisierte TreeGridView uebernimmt diese Funktion.
	// Dennoch bleibt die Struktur der Daten flach. Die Hierarchie wird also erst durch die GUI
	// erstellt.
	//
	// siehe hierzu auch:
	//	http://www.codeproject.com/csharp/DataGridViewTreeLike.asp
	//	http://www.codeproject.com/cs/miscctrl/DataGridViewTreeLiked.asp
	public class TGV : Evdavik.TGV.TreeGridView
	{
		public SurveyDefinition m_def;

		protected override void OnGroupTitlePaint(System.Windows.Forms.DataGridViewRowPostPaintEventArgs e, Rectangle textArea, Brush foreBrush)
		{
			// Any exception ends painting of this row without notice, for example when m_def is
			// null, a column is absent or a cell is not of the expected type.
			try
			{
				Rectangle r;
				// The last choice column is "X" plus the last index of m_def.choices, so five
				// choices give "X4". The title area is widened to that column's right edge.
				Rectangle drawBounds = GetCellDisplayRectangle(Columns["X" + (m_def.choices.Length - 1)].Index, e.RowIndex, false);
				base.OnGroupTitlePaint(e, new Rectangle(textArea.Left, textArea.Top, drawBounds.Right - textArea.Left, textArea.Height), foreBrush);

				// The 0.#% format shows 0.125 as 12.5%.
				double resultGroup = (double)Rows[e.RowIndex].Cells["weight"].Value;
				r = GetCellDisplayRectangle(Columns["significance"].Index, e.RowIndex, false);
				e.Graphics.DrawString(resultGroup.ToString("0.#%"), e.InheritedRowStyle.Font, foreBrush, r,
					new StringFormat { Alignment = StringAlignment.Far });

				double resultRow = (double)Rows[e.RowIndex].Cells["result"].Value;
				r = GetCellDisplayRectangle(Columns["result"].Index, e.RowIndex, false);
				e.Graphics.DrawString(resultRow.ToString("#,##0.#"), e.InheritedRowStyle.Font, foreBrush, r,
					new StringFormat { Alignment = StringAlignment.Far });

				for (int i = 0; i < m_def.scales.Length; i++)
				{
					// There is one column per entry in m_def.scales, named "result0" upward, and
					// its cells hold preformatted strings.
					string sres = (string)Rows[e.RowIndex].Cells["result" + i].Value;
					r = GetCellDisplayRectangle(Columns["result" + i].Index, e.RowIndex, false);
					e.Graphics.DrawString(sres, e.InheritedRowStyle.Font, foreBrush, r,
						new StringFormat { Alignment = StringAlignment.Far });
				}
			}
			catch (Exception)
			{ }
		}

		protected override Brush GetGroupForegroundBrush(System.Windows.Forms.DataGridViewRowPostPaintEventArgs e)
		{
			// Levels 0 to 4 map to black, blue, green, yellow and white, and any other level falls
			// back to the base brush. Each brush is cloned so that the returned instance is
			// separate from the shared system brush.
			int col = (int)Rows[e.RowIndex].Cells[GroupLevelColumn].Value;
			if (col == 0) return (Brush)System.Drawing.Brushes.Black.Clone();
			else if (col == 1) return (Brush)System.Drawing.Brushes.Blue.Clone();
			else if (col == 2) return (Brush)System.Drawing.Brushes.Green.Clone();
			else if (col == 3) return (Brush)System.Drawing.Brushes.Yellow.Clone();
			else if (col == 4) return (Brush)System.Drawing.Brushes.White.Clone();
			return base.GetGroupForegroundBrush(e);
		}
	}
}
