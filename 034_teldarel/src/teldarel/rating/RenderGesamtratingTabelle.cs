/*
 * Renders a 5×5 matrix of future potential (columns 1 to 5) against risk (rows 1 to 5). The cell
 * texts come from the rating data, and the cell that matches the current position is shaded light
 * green. SetData must run before RenderTable, because rd is read without a null check.
 */
using System.Drawing;
using Evdavik;
using Evdavik.Render;
using Evdavik.Services;

using Evdavik.Elements.Table;

namespace teldarel.rating
{
	public class RenderGesamtratingTabelle : TableRenderInfo
	{
		private BaseRatingData rd;

		public RenderGesamtratingTabelle()
		{
			HorzCenterOnPage = true;
			padding.Bottom = 40;
		}

		public override bool
		DisableCopy()
		{
			return true;
		}

		public override void
		RenderTable(RenderLayoutArgs r)
		{
			table = new TableDef
			{ align = ContentAlignment.MiddleCenter };

			var loc = _CentralServices.Translator(Central.Instance);

			var row = table.AddRow();
			row.AddCell().RightFrame = Pens.Black;
			var cell = row.AddCell(loc["Rating.Zukunftspotential"]);
			cell.colspan = 5;
			cell.TopPadding = 5;

			row = table.AddRow();
			row.BottomFrame = Pens.Black;
			row.CellPadding = 5;
			row.AddCell(loc["Rating.Risiko"]).RightFrame = Pens.Black;
			row.AddCell("1");
			row.AddCell("2");
			row.AddCell("3");
			row.AddCell("4");
			row.AddCell("5");

			int colPD;
			int linePD;

			colPD = rd.Zukunft15_ToLine();
			linePD = rd.Risiko_pToLine();

			for (int line = 0; line <= 4; ++line)
			{
				row = table.AddRow();
				row.AddCell((line + 1).ToString()).RightFrame = Pens.Black;

				for (int col = 0; col <= 4; ++col)
				{
					cell = row.AddCell(rd.Tabelle(line, col));
					cell.align = ContentAlignment.MiddleCenter;

					if (linePD > 0 && colPD > 0 && line + 1 == linePD && col + 1 == colPD)
						cell.brush = Brushes.LightGreen;
				}
			}

			// Column 0 holds the risk labels and keeps its natural width, while the five value
			// columns get equal fixed widths.
			table.Columns[1].fixedwidth = 100;
			table.Columns[2].fixedwidth = 100;
			table.Columns[3].fixedwidth = 100;
			table.Columns[4].fixedwidth = 100;
			table.Columns[5].fixedwidth = 100;

			table.KeepAllTogether();

			table.Render(r.g);
		}

		public void
		SetData(BaseRatingData rd)
		{
			this.rd = rd;
		}
	}
}
