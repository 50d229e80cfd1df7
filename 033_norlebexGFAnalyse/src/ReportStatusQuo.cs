/*
 * Builds the status-quo report section: a table of question ratings with the financial rating and
 * a combined total, a bar chart of five values, a RenderMarktportfolio part and a RenderFVMatrix
 * part. The node creates the four render parts in a fixed order, and SetData hands each part its
 * data by that position, so the two lists must stay aligned.
 */
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Elements;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using System;
using System.Drawing;
using System.Xml.Serialization;

namespace norlebex.GFAnalyse
{
	[Node("StatusQuo", "Status-Quo")]
	public class ReportStatusQuoNode : PrintableRenderedNode
	{
		public ReportStatusQuoNode() : base()
		{
		}

		public override Paragraph CreateRenderInfo(bool printing)
		{
			return new Paragraph(new RenderInfo[] { new RenderErfolgspotentiale(), new StatusQuoChart(printing), new RenderMarktportfolio(printing), new RenderFVMatrix(printing) }, this);
		}

		/// <summary>
		/// Questions D, H and O each get their own bar, all other questions are averaged by weight
		/// into the Marktorientierung bar, and the last bar comes from the financial rating.
		/// </summary>
		public override void SetData(Paragraph ri)
		{
			((RenderErfolgspotentiale)ri[0]).SetData(m_document);

			var diagrammDaten = new DataPoint[5];
			var sGF = m_document.Get(GFExtension.SGF);
			var erfolgspotentialeDef = katalog.Erfolgspotentiale;

			float epTotal = 0;
			int epCounter = 0;

			int i = 0;
			diagrammDaten[i] = new DataPoint(); ;

			var ep = m_document.Get(GFExtension.EP);
			foreach (var epFrage in erfolgspotentialeDef.Fragen)
			{
				if (epFrage.Nr != "D" && epFrage.Nr != "H" && epFrage.Nr != "O")
				{
					// A NaN answer makes epTotal NaN, and a zero weight sum makes the quotient
					// 0/0; both end as the fallback 2.0 below.
					epTotal += ep.ResultFrage04(epFrage.Nr, katalog.Erfolgspotentiale, sGF) * ep.GetWichtung(epFrage.Nr);
					epCounter += ep.GetWichtung(epFrage.Nr);
				}
				else
				{
					if (epFrage.Nr == "D") diagrammDaten[i].label = Central.Instance.Translator()["VC.OrganisationPlanung"];
					else if (epFrage.Nr == "H") diagrammDaten[i].label = Central.Instance.Translator()["VC.ProduktionTechnologie"];
					else if (epFrage.Nr == "O") diagrammDaten[i].label = Central.Instance.Translator()["VC.MitarbeiterFührung"];

					diagrammDaten[i].yvalue = ep.ResultFrage04(epFrage.Nr, katalog.Erfolgspotentiale, sGF);

					if (float.IsNaN((float)diagrammDaten[i].yvalue)) diagrammDaten[i].yvalue = 2.0;
					// After a bar is filled the index moves on and a fresh DataPoint is placed
					// there, so the slot after the last of D, H and O is ready for the
					// Marktorientierung bar.
					i++;
					diagrammDaten[i] = new DataPoint();
				}
			}
			diagrammDaten[i].label = Central.Instance.Translator()["VC.Marktorientierung"];
			diagrammDaten[i].yvalue = epTotal / epCounter;
			if (float.IsNaN((float)diagrammDaten[i].yvalue)) diagrammDaten[i].yvalue = 2.0;
			i++;

			var fFR = m_document.Get(UP.Finanzkennzahlen);
			// The rating is inverted, so rating 1 gives 4 and rating 5 gives 0.
			diagrammDaten[i] = new DataPoint(Central.Instance.Translator()["VC.finanzStaerke"], 5 - fFR.Rating(), double.NaN);
			if (float.IsNaN((float)diagrammDaten[i].yvalue)) diagrammDaten[i].yvalue = 2.0;

			i = 0;
			// Shifting every value down by 2 moves the 0-to-4 range onto the chart's -2-to-2 axis,
			// so the NaN fallback of 2.0 lands on the average line at 0.
			for (; i < diagrammDaten.Length; i++) diagrammDaten[i].yvalue = diagrammDaten[i].yvalue - 2.0;

			((StatusQuoChart)ri[1]).SetData(ref diagrammDaten);
			((RenderMarktportfolio)ri[2]).setdata(ref m_document);
			((RenderFVMatrix)ri[3]).setdata(ref sGF);
		}
	}

	public class StatusQuoChart : RenderBarChart
	{
		public StatusQuoChart(bool printing)
			: base()
		{
			var its = (ILocalizeString)Central.Instance.Translator();

			chart = new BarChartVertBlockLabel();  // add a bar chart

			if (printing)
				chart.titel.Text = its["VC.StatusQuoAnalyse"]; // set the title

			// modify the yaxis
			chart.YAxis.Titel.Text = "";
			chart.SetYScale(-2.0f, 2.0f, 0.0f);
			chart.YAxis.ticklabels.Add(-2.0, its["VC.negativ"]);
			chart.YAxis.ticklabels.Add(0.0, its["VC.Durchschnitt"]);
			chart.YAxis.ticklabels.Add(2.0, its["VC.positiv"]);
			chart.XAxis.Titel.Text = "";
			chart.XAxis.tickfont = new Font("Arial", 10, FontStyle.Regular);
		}
	}

	public class RenderErfolgspotentiale : TableRenderInfo
	{

		private IDocument m_unt = null;


		public RenderErfolgspotentiale() : base()
		{
		}

		/// <summary>
		/// Blends the score with the inverted financial rating, weighting the score by the number
		/// of stored answers: with 9 answers, score 2 and rating 3, the total is (9*2 + 2) / 10 =
		/// 2.
		/// </summary>
		public double ErfolgspotentialeGesamt()
		{
			var ep = m_unt.Get(GFExtension.EP);
			float epv = ep.score(katalog.Erfolgspotentiale, m_unt.Get(GFExtension.SGF));
			int weight = ep.antworten.Count;

			var fFR = m_unt.Get(teldarel.data.UP.Finanzkennzahlen);

			double fFRrat = 5 - fFR.Rating();
			double total = ((weight * epv) + fFRrat) / (weight + 1);

			return total;
		}


		public override void RenderTable(RenderLayoutArgs r)
		{
			// SetData must be called before rendering.
			if (m_unt == null) throw new ArgumentNullException("RenderErfolgspotentiale-unt");

			table = new TableDef();
			table.align = System.Drawing.ContentAlignment.TopLeft;

			var its = (ILocalizeString)Central.Instance.Translator();

			if (r.printing)
			{
				TableRow titlerow = table.AddRow();
				titlerow.CopyProperties(TableStyles.Title);
				TableCell cell = titlerow.AddCell(its["VC.Erfolgspotentiale"]);
				cell.colspan = 3;

				//heading like an empty "headerline"
				cell = table.AddRow().AddCell(" ");
				cell.colspan = 3;
				cell.CopyProperties(TableStyles.Header);
			}

			var def = katalog.Erfolgspotentiale;

			Brush[] rowbrushes = { Brushes.White, Brushes.LightGray };
			Ball ball = new Ball(Color.LightBlue, Color.Blue);
			int row = 0;

			Erfolgspotential ep = m_unt.Get(GFExtension.EP);
			foreach (var f in def.Fragen)
			{
				var result = ep.ResultFrage04(f.Nr, katalog.Erfolgspotentiale, m_unt.Get(GFExtension.SGF));
				var wgt = ep.GetWichtung(f.Nr);
				TableRow tr = table.AddRow();
				tr.brush = rowbrushes[row % 2];
				row++;
				tr.AddCell(f.Titel);

				// The last argument grows by 3 for each weight point, so a weight of 2 gives 10.
				TableCell cell = tr.AddCell(new RatingCell(ball, result, 0, 4, 4 + wgt * 3));
				cell.colspan = 2;
			}


			var fFR = m_unt.Get(teldarel.data.UP.Finanzkennzahlen);
			TableRow trfFR = table.AddRow();
			trfFR.TopFrame = new Pen(TableStyles.OuterFrameColor);
			trfFR.AddCell(its["VC.Finanzrating"]);
			// Negating the rating makes the -5-to--1 range run from rating 5 on the left to rating
			// 1 on the right, which is the "positiv" side of the legend.
			TableCell cellfFR = trfFR.AddCell(new RatingCell(ball, (float)(-fFR.Rating()), -5, -1, 16));
			cellfFR.colspan = 2;

			TableCell cell1 = table.AddRow().AddCell(" ");
			cell1.colspan = 3;
			cell1.CopyProperties(TableStyles.Header);

			TableRow trEPGesamt = table.AddRow();

			TableCell cellGesamt = trEPGesamt.AddCell(its["VC.ErfolgspotentialeGesamt"]);
			cellGesamt.bold = true;
			cellGesamt = trEPGesamt.AddCell(new RatingCell(ball, (float)ErfolgspotentialeGesamt(), 0, 4, 16));
			cellGesamt.colspan = 2;

			trEPGesamt.TopPadding = 4;
			trEPGesamt.BottomPadding = 4;

			TableRow legende = table.AddRow();
			legende.AddCell();
			legende.AddCell(its["VC.negativ"]).align = System.Drawing.ContentAlignment.MiddleLeft;
			legende.AddCell(its["VC.positiv"]).align = System.Drawing.ContentAlignment.MiddleRight;

			table.Columns[1].minwidth = 50;
			table.Columns[2].minwidth = 50;
			table.Columns[0].fixedwidth = 300;

			// The first render only measures the table. Spare page width then goes to column 1,
			// the question rows get a common height, and the second render lays out the final
			// sizes.
			table.Render(r.g);
			if (table.size.Width < r.pagewidth)
			{
				// Column 1 absorbs the gap: with the table 500 wide, the page 600 wide and column
				// 1 at 50, the fixed width becomes 150.
				table.Columns[1].fixedwidth = (int)Math.Round((table.Columns[1].realwidth + r.pagewidth) - table.size.Width);
			}
			int ROWWHEIGHT = 0;
			// Rows from index 2 to RowCount-5 are the question rows when printing, with the two
			// title rows above and the financial, spacer, total and legend rows below; without
			// printing there are no title rows and the range starts at 0.
			for (int i = r.printing ? 2 : 0, len = table.RowCount() - 5; i <= len; i++)
			{
				ROWWHEIGHT = Math.Max(ROWWHEIGHT, table.rows[i].height);
			}

			for (int i = r.printing ? 2 : 0, len = table.RowCount() - 5; i <= len; i++)
			{
				table.rows[i].minheight = ROWWHEIGHT;
			}

			table.Render(r.g);
			table.KeepAllTogether();
		}

		public void SetData(IDocument unt)
		{
			m_unt = unt;
		}
	}


	#region BarChartVertLabel
	public class BarChartVertLabel : BarChart
	{
		public BarChartVertLabel() : base()
		{
			XAxis = new XAxisDefVertLabels();
			((XAxisDefVertLabels)XAxis).angle = -90.0f;
		}
	}
	#endregion BarChartVerTLabel
}
