/*
 * Renders the risk catalog as a landscape table with one column per risk category. An optional
 * first header row groups the categories under their Sparte names, and a second header row names
 * each category. The body lists each category's risk fields top to bottom, padding shorter columns
 * with blank cells. Every column then gets the same fixed width.
 */
namespace norlebex.Risiken
{
	using Evdavik;
	using Evdavik.Algebra;
	using static Evdavik.Central;
	using Evdavik.Destiny;
	using Evdavik.Documents;
	using Evdavik.Elements.Chart;
	using Evdavik.Elements.Table;
	using Evdavik.Infrastructure;
	using Evdavik.Infrastructure.Attributes;
	using Evdavik.Nodes;
	using Evdavik.Render;
	using Evdavik.Services;
	// using Evdavik.Summary.Data;
	// using Evdavik.TreeNodes;
	using System.Linq;
	[ReportAttribute("ReportRisikofelder", "Report Risikofelder")]
	public class ReportRisikofelder : Evdavik.Render.TableRenderInfo, Evdavik.Render.IRenderDocument
	{
		public ReportRisikofelder()
		{
			this.Landscape = true;
		}

		public override void RenderTable(Evdavik.Render.RenderLayoutArgs r)
		{
			this.table = new Evdavik.Elements.Table.TableDef();

			// The whole catalog is read from the central instance; the document passed to
			// SetDocument plays no part.
			var k = Evdavik.Services._RIServicesExtension.RisikoKategorien(Evdavik.Services._CentralServices.Catalog(Evdavik.Central.Instance));


			Evdavik.Elements.Table.TableRow tr = this.table.AddRow();
			tr.CopyProperties(Evdavik.Elements.Table.TableStyles.Header);
			// The grouping row is added only when there is more than one Sparte. Each Sparte spans
			// as many columns as it has categories, and a Sparte with no categories gets no cell.
			if (k.RisikoSparte.Length > 1)
			{
				foreach (var sp in k.RisikoSparte)
				{
					if (sp.risikokategorie != null && sp.risikokategorie.Length > 0)
					{
						tr.AddCell(sp.bezeichnung).colspan = sp.risikokategorie.Length;
					}
				}
			}

			tr = this.table.AddRow();
			tr.CopyProperties(Evdavik.Elements.Table.TableStyles.Header);

			foreach (var item in k.katalog)
			{
				tr.AddCell(item.bezeichnung);
			}

			// The number of body rows is the length of the longest field list. An empty
			// catalog gives no body rows.
			int mx = k.katalog.Select(x => x.risikofelder.Length).DefaultIfEmpty(0).Max();
			// For example, categories with 2, 4 and 1 fields give 4 body rows, and the third
			// column holds a blank cell in rows 2 to 4.
			for (int i = 0; i < mx; i++)
			{
				tr = this.table.AddRow();
				foreach (var item in k.katalog)
				{
					if (i < item.risikofelder.Length)
					{
						tr.AddCell(item.risikofelder[i].bezeichnung);
					}
					else
					{
						// An empty cell keeps later columns aligned under their headers.
						tr.AddCell();
					}
				}
			}

			// An empty catalog runs this loop zero times, so the division below never sees a zero
			// count.
			for (int x = 0; x < k.katalog.Length; x++)
			{
				this.table.Columns[x].fixedwidth = System.Convert.ToInt32(System.Math.Round((double)(r.pagewidth / k.katalog.Length)));
			}

			Evdavik.Elements.Table.TableStyles.DefaultTableFrame(this.table);

			this.table.Render(r.g);
		}

		void Evdavik.Render.IRenderDocument.SetDocument(Evdavik.Documents.IDocument doc)
		{
			;
		}
	}
}
