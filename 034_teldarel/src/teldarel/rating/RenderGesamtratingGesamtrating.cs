/*
 * Draws one framed, page-centred title table with the overall rating: a translated heading, the
 * rating grade in bold and a text cell, plus an optional caption row with the scale name. SetData
 * must supply the rating data before RenderTable runs, because RenderTable throws
 * ArgumentNullException while rd is null.
 */
using System;
using System.Drawing;

using Evdavik.Aggr;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Render;
using Evdavik.Services;

using Evdavik.Elements.Table;

namespace teldarel.rating
{
	public class RenderGesamtratingGesamtrating : TableRenderInfo
	{
		protected BaseRatingData rd;

		public RenderGesamtratingGesamtrating()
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
			if (rd == null)
				throw new ArgumentNullException("RenderGesamtRatingGesamtRating-rd");

			table = new TableDef
			{ fontsize = 14, CellPadding = 5 };

			var row = table.AddRow();
			row.AddCell(_CentralServices.Translator(Central.Instance)["Gesamtrating.Heading"]).align = ContentAlignment.MiddleRight;
			string val = null;

			// Zeichen returns the grade for the bold middle cell and fills val through ref, and
			// val becomes the text of the third cell.
			var cellrat = row.AddCell(rd.Zeichen(ref val));
			var podon = SimOptions.UIOptions.ShowPoD;

			// With ShowPoD on, a PoD of 0.0123 appends " (PD 1.23%)" to that third cell.
			if (podon)
				val += string.Format(" (PD {0:0.##%})", rd.PoD());

			cellrat.bold = true;

			row.AddCell(val);

			table.CopyProperties(TableStyles.Title);

			// The scale caption row spans every cell of the heading row; that row holds 3 cells,
			// as PD is appended to the text of the last one.
			if (rd.ScaleName != string.Empty)
			{
				row = table.AddRow();
				var cell = row.AddCell(rd.ScaleName);
				cell.fontsize = 8.25f;
				cell.align = ContentAlignment.MiddleCenter;
				cell.colspan = 3;
				row.CellPadding = 1;
			}

			table.BoxFrame = new Pen(Color.DarkBlue, 2);

			table.Render(r.g);
		}

		public void
		SetData(BaseRatingData rd)
		{
			this.rd = rd;
		}
	}
}
