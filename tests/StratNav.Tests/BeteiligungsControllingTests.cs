/*
 * Builds a list of two holdings with one extra column and checks two views of it. The rowset
 * formatter's matrix ends in a total row for summed columns, and edits to its cells go back into
 * the holdings. The portfolio report's charts plot the key figures that the document's axis
 * indices choose. Both tests share Holdings, which fills extra column 0, so the column list passed
 * to it must already hold that column.
 */
using System.Linq;
using norlebex.BeteiligungsControlling;
using Evdavik.Render;
using Xunit;

namespace StratNav.Tests
{
	public class BeteiligungsControllingTests
	{
		/// <summary>
		/// Holding A gets 5 and holding B gets 7 in extra column 0, so a summed extra column totals
		/// 12.
		/// </summary>
		static Beteiligungsliste Holdings(ColumnListe extras)
		{
			var list = new Beteiligungsliste();
			list.Add(new Beteiligung { Name = "A", UmsatzIst = 100, EBIT = 10, UmsatzPlan = 120 });
			list.Add(new Beteiligung { Name = "B", UmsatzIst = 200, EBIT = 30, UmsatzPlan = 150 });
			list[0].ExtraItem_set(0, extras, 5);
			list[1].ExtraItem_set(0, extras, 7);
			return list;
		}

		[Fact]
		public void HoldingsTableSumsSummedColumnsAndFollowsEdits()
		{
			var extras = new ColumnListe();
			extras.InsertAt(0);
			extras[0].name = "Mitarbeiter";
			extras[0].sum = true;
			var list = Holdings(extras);
			var f = new BeteiligungenRowsetFormatter(list, null, null, extras);
			// The total row comes right after the two holding rows, at index 2. Column 1 totals
			// actual sales, 100 + 200 = 300, and column 16 totals the extra column, 5 + 7 = 12.
			int total = f.matrix.Rows - 1;
			Assert.Equal(2, total);
			Assert.Equal(300.0, (double)f.matrix[total, 1].Value);
			Assert.Equal(12.0, (double)f.matrix[total, 16].Value);
			Assert.Null(f.matrix[total, 7].Value); // EBIT-Marge (a ratio) is not summed

			// Writing A's actual sales through the matrix changes the holding itself, and the
			// total row then shows 150 + 200 = 350.
			f.matrix[0, 1].Value = 150.0;
			Assert.Equal(150.0, list[0].UmsatzIst);
			Assert.Equal(350.0, (double)f.matrix[total, 1].Value);
		}

		[Fact]
		public void PortfolioChartPlotsTheChosenKeyFigures()
		{
			// x1/y1 choose the first portfolio chart's axes (actual sales, EBIT) and x2/y2 choose
			// the second chart's axes.
			var doc = new ZalnoliaCtrlData { x1 = 0, y1 = 3, x2 = 15, y2 = 6 };
			doc.extraslist.InsertAt(0);
			doc.extraslist[0].name = "Mitarbeiter";
			doc.list = Holdings(doc.extraslist);
			var report = new Paragraph(BeteiligungsControllingNode.Statements(false), null);
			BeteiligungsControllingNode.Fill(report, doc);

			var chart = (RPortfolioChart)((RenderPortfoliomatrix)report[1]).chart;
			Assert.Equal("Umsatz Ist", chart.XAxis.Titel.Text);
			Assert.Equal("EBIT", chart.YAxis.Titel.Text);
			Assert.Equal(1, chart.RowCount);
			Assert.True(chart.XAxis.minvalue <= 100 && chart.XAxis.maxvalue >= 200);
			Assert.True(chart.YAxis.minvalue <= 10 && chart.YAxis.maxvalue >= 30);
			Assert.Equal(2, chart.Legende.Table.RowCount());
			// chart item 15 is the first extra column, item 6 the EBIT margin (percent axis)
			var chart2 = ((RenderPortfoliomatrix)report[2]).chart;
			Assert.Equal("Mitarbeiter", chart2.XAxis.Titel.Text);
			Assert.Equal(7.0, chart2.Row(0).points.Max(p => p.xvalue));
			Assert.Same(teldarel.common.currency.percentonedigit, chart2.YAxis.numberformat);
		}
	}
}
