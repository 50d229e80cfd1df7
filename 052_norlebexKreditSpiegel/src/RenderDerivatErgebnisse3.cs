/*
 * Renders a table comparing each mix's results against mix 0. SetData supplies the findings and
 * document, and RenderTable draws two header rows followed by one row per mix and year. ErgLine
 * fills each row with eight cells: the difference in mean net income and in its quantile at the
 * cockpit level, each given as an absolute value and as a share of EBITDA, interest expense and
 * financial result. Without findings, only a centred ResultMissing message is drawn.
 */
using System;
using System.Linq;
using Evdavik.Sim;
using Evdavik.Render;
using Evdavik.Elements.Table;
using teldarel.data;
using System.Drawing;
using Evdavik.Aggr;

namespace norlebex.KreditSpiegel
{
	public class RenderDerivatErgebnisse3 : TableRenderInfo
	{
		Findings data = null;
		RDoc doc;
		protected float[] q = new float[2] { 0.99f, 0.95f };
		protected int result;

		private void ErgLine(TableRow row, int mix, int jahr)
		{
			Result nused = data.Result["Jahresueberschuss", jahr, mix];
			Result nused0 = data.Result["Jahresueberschuss", jahr, 0];

			Result ebitda = data.Result["EBITDA", jahr, mix];
			Result zinsaufwendungen = data.Result["zinsaufwendungen", jahr, mix];
			Result finanzergebnis = data.Result["finanzergebnis", jahr, mix];

			// Missing results still get eight empty cells so the row keeps the column layout.
			if (nused == null || nused0 == null || ebitda == null || zinsaufwendungen == null || finanzergebnis == null)
			{
				for (int i = 1; i <= 4 * 2; i++) row.AddCell();
				return;
			}

			// Mean net income 120 in this mix and 100 in mix 0 give 20; with mean EBITDA 400 the
			// share reads 5.00%.
			double UJD = nused.mw - nused0.mw;

			TableItem ti = row.AddCell((UJD).ToString("#,##0.00"));
			ti.align = ContentAlignment.MiddleRight;
			ti = row.AddCell((UJD / ebitda.mw).ToString("0.00%"));
			ti.align = ContentAlignment.MiddleRight;
			ti = row.AddCell((UJD / zinsaufwendungen.mw).ToString("0.00%"));
			ti.align = ContentAlignment.MiddleRight;
			ti = row.AddCell((UJD / finanzergebnis.mw).ToString("0.00%"));
			ti.align = ContentAlignment.MiddleRight;

			float qf = (float)Evdavik.Services._Framework.NiveausRequested(Evdavik.Central.Instance)["cockpit"];

			double QUJD = nused.Quantilwert(qf) - nused0.Quantilwert(qf);

			ti = row.AddCell((QUJD).ToString("#,##0.00"));
			ti.align = ContentAlignment.MiddleRight;
			ti = row.AddCell((QUJD / ebitda.mw).ToString("0.00%"));
			ti.align = ContentAlignment.MiddleRight;
			ti = row.AddCell((QUJD / zinsaufwendungen.mw).ToString("0.00%"));
			ti.align = ContentAlignment.MiddleRight;
			ti = row.AddCell((QUJD / finanzergebnis.mw).ToString("0.00%"));
			ti.align = ContentAlignment.MiddleRight;
		}

		public override void RenderTable(Evdavik.Render.RenderLayoutArgs r)
		{
			table = new TableDef();

			Evdavik.ILocalizeString lz = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);

			if (data == null)
			{
				table.align = ContentAlignment.MiddleCenter;
				table.AddRow().AddCell(lz["ResultMissing"]);
				table.Columns[0].fixedwidth = (int)Math.Round(r.pagewidth - 5);
				table.Render(r.g);
				return;
			}

			table.align = ContentAlignment.MiddleRight;

			TableRow row = table.AddRow();
			row.CopyProperties(TableStyles.Header);
			row.AddCell();
			row.AddCell("Ergebniswirkung").colspan = 4;
			row.AddCell("Risikowirkung").colspan = 4;


			row = table.AddRow();
			row.CopyProperties(TableStyles.Header);
			row.AddCell();
			row.AddCell("absolut");
			row.AddCell("Anteil an \r\nEBITDA");
			row.AddCell("Anteil am \r\nZinsaufwand");
			row.AddCell("Anteil am \r\nFinanzergebnis");
			row.AddCell("absolut");
			row.AddCell("Anteil an \r\nEBITDA");
			row.AddCell("Anteil an \r\nZinsaufwand");
			row.AddCell("Anteil am \r\nFinanzergebnis");

			Jahresabschluesse pl = doc.planungen;

			// Mixes 1 to 5 and years 0 to 4 are shown; a mix with no year-0 result adds no rows.
			for (int m = 1; m <= 5; m++)
			{

				if (data.Result["Jahresueberschuss", 0, m] != null)
				{
					for (int j = 0; j <= 4; j++)
					{
						if (data.Result["Jahresueberschuss", j, m] == null)
							continue;


						row = table.AddRow();
						row.align = ContentAlignment.MiddleLeft;

						Jahresabschluss jahr;
						if (j < pl.Length)
							jahr = pl[j];
						else
						{
							// Years past the plan copy the last plan year and shift it: with three
							// plan years, j = 4 copies year 2 and adds two years.
							jahr = (Jahresabschluss)(pl[pl.Length - 1].CreateCopy());
							jahr.AddYears(j - pl.Length + 1);
						}
						row.AddCell("Mix " + m + "-" + jahr.bezeichnung);
						ErgLine(row, m, j);
					}
				}
				// The frame goes on the last row added, closing the mix's group; if the mix added
				// no rows, the previous row gets it again.
				row.BottomFrame = new Pen(Color.DarkBlue, 1.5f);
			}
			table.KeepAllTogether();

			TableStyles.DefaultTableFrame(table);
			table.Render(r.g);
		}

		public void SetData(Findings data, RDoc doc, int result)
		{
			this.data = data;
			this.doc = doc;
			this.result = Math.Min(5, Math.Max(0, result));
		}
	}
}
