/*
 * Builds a table of the four partial ratings (industry, bank, financial, success potential), each
 * shown as a RatingCell with its computed score and its weight. Below them come the combined
 * future-potential row and then either a risk row or a row of grade labels. The table has eight
 * columns: a label column, five scale columns spanned by each RatingCell, a score column and a
 * weight column. RenderTable renders twice, first to measure and then after spreading the free
 * page width evenly over the five scale columns. SetData must run first, because rd is read
 * without a null check.
 */
using System;
using System.Drawing;
using norlebex.gesamtrating;
// using Evdavik.Agents;
using Evdavik.Aggr;
using Evdavik.BasicApp;
using Evdavik;
using Evdavik.Render;
using Evdavik.Services;
using teldarel.data;

using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;

namespace teldarel.rating
{
#pragma warning disable 612
	public class
	RenderGesamtratingTeile
	: TableRenderInfo
	{
		private BaseRatingData rd;

		public
		RenderGesamtratingTeile()
		{
			padding.Bottom = 20;
		}

		public override bool
		DisableCopy()
		{
			return true;
		}

		public override void
		RenderTable(RenderLayoutArgs r)
		{
			this.table = new TableDef
			{
				CellPadding = 4,
				align = ContentAlignment.TopLeft
			};

			Zukunftspotential gew;

			gew = rd.ZukunftspotentialGewicht();

			var loc = _CentralServices.Translator(Central.Instance);

			TableRow row = table.AddRow();
			row.AddCell();
			// The header row labels the scale ends: "negativ" spans scale columns 1 and 2, an
			// empty cell sits over 3, "positiv" spans 4 and 5, and empty cells follow for the
			// score and weight columns.
			var cell = row.AddCell(loc["negativ"]);
			cell.align = ContentAlignment.MiddleLeft;
			cell.colspan = 2;

			row.AddCell("");

			cell = row.AddCell(loc["positiv"]);
			cell.align = ContentAlignment.MiddleRight;
			cell.colspan = 2;

			row.AddCell();
			row.AddCell();

			row.CopyProperties(TableStyles.Header);
			row.minheight = 14;

			Ball bl = new Ball(Color.LightBlue, Color.Blue);

			row = table.AddRow();
			row.AddCell(loc["Rating.Branchenrating"]).fontsize = 11;
			// The visual 1..5 value is negated to fit the -5..-1 range passed to RatingCell, so 1
			// maps to -1 and 5 to -5. The score column shows the computed value with at most one
			// decimal, e.g. 2.46 as "2.5". Weights print as whole percentages, e.g. 0.25 as "25%".
			row.AddCell(new RatingCell(bl, -rd.Tuning.ScaleVisuell15(RatingTuning.RatingType.branche, rd.branchen), -5, -1, true, 12)).colspan = 5;
			row.AddCell(rd.Tuning.ScaleRechnerisch15(RatingTuning.RatingType.branche, rd.branchen).ToString("0.#")).align = ContentAlignment.MiddleRight;
			row.AddCell(string.Format("{0:0%}", gew.branchen)).align = ContentAlignment.MiddleRight;

			row = table.AddRow();
			row.AddCell(loc["Rating.Bankenrating"]).fontsize = 11;
			row.AddCell(new RatingCell(bl, -rd.Tuning.ScaleVisuell15(RatingTuning.RatingType.bank, rd.bankbeziehung), -5, -1, true, 12)).colspan = 5;
			row.AddCell(rd.Tuning.ScaleRechnerisch15(RatingTuning.RatingType.bank, rd.bankbeziehung).ToString("0.#")).align = ContentAlignment.MiddleRight;
			row.AddCell(string.Format("{0:0%}", gew.banken)).align = ContentAlignment.MiddleRight;

			row = table.AddRow();
			row.AddCell(loc["Rating.Finanzrating"]).fontsize = 11;
			row.AddCell(new RatingCell(bl, -rd.Tuning.ScaleVisuell15(RatingTuning.RatingType.finanzen, rd.Finanzkennzahlen), -5, -1, true, 12)).colspan = 5;
			row.AddCell(rd.Tuning.ScaleRechnerisch15(RatingTuning.RatingType.finanzen, rd.Finanzkennzahlen).ToString("0.#")).align = ContentAlignment.MiddleRight;
			row.AddCell(string.Format("{0:0%}", gew.finanzen)).align = ContentAlignment.MiddleRight;

			row = table.AddRow();
			row.AddCell(loc["Rating.Erfolgspotentiale"]).fontsize = 11;
			row.AddCell(new RatingCell(bl, -rd.Tuning.ScaleVisuell15(RatingTuning.RatingType.EP, rd.erfolgspotentiale), -5, -1, true, 12)).colspan = 5;
			row.AddCell(rd.Tuning.ScaleRechnerisch15(RatingTuning.RatingType.EP, rd.erfolgspotentiale).ToString("0.#")).align = ContentAlignment.MiddleRight;
			row.AddCell(string.Format("{0:0%}", gew.erfolgspotentiale)).align = ContentAlignment.MiddleRight;
			// The blue line separates the four weighted parts from the combined row below, whose
			// weight is always shown as 100%.
			row.BottomFrame = new Pen(Color.Blue, 2);

			row = table.AddRow();
			row.AddCell(loc["Rating.Zukunftspotential"]).fontsize = 11;
			row.AddCell(new RatingCell(bl, -rd.Zukunftspotential15(), -5, -1, true, 15)).colspan = 5;
			row.AddCell(rd.Zukunftspotential15().ToString("0.#")).align = ContentAlignment.MiddleRight;
			row.AddCell("100%").align = ContentAlignment.MiddleRight;

			if (rd.MitRisiken)
			{
				row.BottomPadding = 10;
				row = table.AddRow();
				row.AddCell(loc["Rating.Risiken"]).fontsize = 11;
				row.AddCell(new RatingCell(bl, -rd.Risiko15, -5, -1, true, 15)).colspan = 5;
				row.AddCell(rd.Risiko15.ToString("0.#")).align = ContentAlignment.MiddleRight;
				row.AddCell(string.Empty).align = ContentAlignment.MiddleRight;
			}
			else
			{
				// Without risks, a legend row puts one grade label under each of the five scale
				// columns, from CCC in column 1 to AAA/AA in column 5.
				row = table.AddRow();
				row.AddCell();
				row.AddCell("CCC").align = ContentAlignment.MiddleLeft;
				row.AddCell("B").align = ContentAlignment.MiddleCenter;
				row.AddCell("BB").align = ContentAlignment.MiddleCenter;
				row.AddCell("BBB").align = ContentAlignment.MiddleCenter;
				row.AddCell("AAA/AA").align = ContentAlignment.MiddleRight;
				row.AddCell();
				row.AddCell();
			}

			// This padding applies to whichever row was added last, either the risk row or the
			// legend row.
			row.BottomPadding = 20;
			table.Columns[1].minwidth = 40;
			table.Columns[2].minwidth = 40;
			table.Columns[3].minwidth = 40;
			table.Columns[4].minwidth = 40;
			table.Columns[5].minwidth = 40;

			table.Render(r.g);

			// Worked example: if the scale columns span 250 in a 500-wide table on a 600-wide
			// page, wide becomes 350 and each of columns 1 to 5 is fixed at 70. The minwidth
			// values above only shape the first, measuring render.
			float wide = table.RealColumnSpanWidth(1, 5);

			if (table.size.Width < r.pagewidth)
				wide += r.pagewidth - table.size.Width;

			wide /= 5;

			for (int c = 1; c <= 5; ++c)
			{
				table.Columns[c].fixedwidth = (int)Math.Round(wide);
			}

			table.Render(r.g);
			table.KeepAllTogether();
		}

		public void
		SetData(BaseRatingData rd)
		{
			this.rd = rd;
		}
	}
#pragma warning restore 612
}
