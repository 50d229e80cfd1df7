/*
 * Renders a two-column table of key figures for one annual account. SetData must run first: it
 * stores the title year, the account's parameters, the culture and the list of position terms, and
 * reads one value per term from the account. RenderTable then writes a title and header row,
 * followed by one row per term pairing its label with its formatted value. Labels and formats are
 * both looked up per term through the document culture.
 */
namespace norlebex.uprofil
{
	using System.Drawing;
	using System.Linq;

	using Key	= Evdavik.Key<Evdavik.Documents.DocMbr>;
	//using FDoc	= Evdavik.Documents.FastDoc;
	//using Doc	= Evdavik.Aggr.RDoc;
	using IRDoc	= Evdavik.Documents.IReadonlyDoc;

	using Evdavik;
	using Evdavik.Aggr;
	using Evdavik.Render;
	using Evdavik.Services;
	using Evdavik.Documents;
	using Evdavik.Properties;
	using Evdavik.Formatting;
	using Evdavik.Elements.Table;
	using Evdavik.Infrastructure.Attributes;

	using teldarel.data;
	using teldarel.MJPlanung;
	//using teldarel.RatingForecast;
	//using res = norlebex.uprofil.Resources.RenderResources;

	public class RenderTopkennzahlen : TableRenderInfo
	{
		private double[]             values;
		private string               jahr;
		private JAParameter          jp;
		private string[]             terme;
		private IResultPositionLabel m_rpl;

		public override void RenderTable(RenderLayoutArgs r)
		{
			table = new TableDef { align = ContentAlignment.TopLeft};

			var title = table.AddRow();
			var t = Evdavik.Services._CentralServices.Translator(Central.Instance);

			title.CopyProperties(TableStyles.Title);
			title.AddCell(t["TKZ.Title"] + " " + jahr,false).colspan =2;

			var header = table.AddRow();

			header.CopyProperties(TableStyles.Header);
			header.AddCell(t["TKZ.Kennzahlen"], false);
			header.AddCell(t["TKZ.Wert"], false);

			// The adjustment note is driven by the "BereinigungIMM" parameter of the account's
			// manager.
			RenderJahresabschluesse.AddBereinigungHinweis(jp.get_ItemObject<bool> ("BereinigungIMM"), table, 2, false);

			var bs = TopkennzahlenBezeichnungen();
			var fmt = TopkennzahlenFormate();

			// With no values the table holds only the title, header and note rows.
			if(values != null)
			{
				// Labels, formats and values all come from terme in the same order, so index i
				// refers to the same position in each array.
				for (int i = 0; i < values.Length; i++)
				{
					var r1 = table.AddRow();

					r1.AddCell(bs[i], false);
					r1.AddCell(fmt[i].Format(values[i],false), true).align = ContentAlignment.MiddleRight;
				}
			}

			TableStyles.DefaultTableFrame(table);
			// The table is laid out once, then kept together and given 200 minimum widths per
			// column, then laid out again so the final rendering uses these settings.
			table.Render(r.g);
			table.KeepAllTogether();
			table.Columns[0].minwidth = 200;
			table.Columns[1].minwidth = 200;
			table.Render(r.g);
		}

//---------------------------------------------------------------------------

		public void SetData(IRDoc doc, Jahresabschluss ja, string[] terme)
		{
			m_rpl    = doc.Culture();

			jahr   = ja.bezeichnung;
			jp     = ja.JAManager.param;
			this.terme = terme;

			values = Topkennzahlen(ja);
		}

		public double[] Topkennzahlen(Jahresabschluss ja)
	    {
			// Terms {"umsatz", "zinsaufwendungen"} give the values [ja["umsatz"],
			// ja["zinsaufwendungen"]].
			return terme.Select(x => ja[x]).ToArray();
	    }

	    public string[] TopkennzahlenBezeichnungen()
	    {
			return terme.Select(x => m_rpl.PositionLabel(x)).ToArray();
	    }

	    public INumberFormat<double>[] TopkennzahlenFormate()
	    {
			var temp = Evdavik.Services._GlobalTemplates.GlobalTemplates(Central.Instance);

			var t = (PropertyTemplate) temp.isttemplate.SourceTemplate;

			return terme.Select(x => m_rpl.PositionFormatter(x)).ToArray();
	    }
	}
}
