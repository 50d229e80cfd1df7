/*
 * Builds a two-column checklist table from the risk catalog. The table starts with a title row
 * across both columns. Then, for each catalog risk under every field of every category, it adds a
 * gray heading row and a row with a checkbox picture and the question. A box is checked when the
 * inventory taken in SetDocument holds a risk with that catalog number. The Empty variant drops
 * the inventory, so every box is drawn unchecked.
 */
using Evdavik;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;
using teldarel.data;
// using norlebex.uprofil.data;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Documents;
using Evdavik.Services;
using System.Windows.Forms;

namespace norlebex.Risiken
{
	/// <summary>
	/// Risikocheckliste
	/// </summary>
	[ReportAttribute("ReportRisikoCheck","Report RisikoCheck")]
	public class ReportRisikoCheck : TableRenderInfo, IRenderDocument
	{
	
		protected Risikoinventar m_inventar;
		



		
		
		public override void RenderTable( RenderLayoutArgs r )
		{

			this.table = new TableDef();

			TableRow trow = table.AddRow();
			trow.CopyProperties(TableStyles.Title);
			trow.AddCell( Central.Instance.Translator()["Risikocheck.Node"], false).colspan = 2;


			foreach (Risikokategorie kategorie in Central.Instance.Catalog().RisikoKategorien().katalog)
			{
				// Categories without fields and fields without catalog risks add no rows.
				if(kategorie.risikofelder != null)
				{
					foreach (Risikofeld feld in kategorie.risikofelder)
					{
						
						if(feld.katalog != null)
						{
							foreach (Katalogrisiko katalog in feld.katalog)
							{
								trow = table.AddRow();
								trow.brush = Brushes.LightGray;
								trow.AddCell(kategorie.bezeichnung + " - " + katalog.titel_, false ).colspan = 2;

								trow = table.AddRow();

								// With no inventory, every row gets an unchecked box. Otherwise a
								// box is checked only when RiskByCatNr finds an entry for the
								// catalog number.
								if(m_inventar != null)
									trow.AddCell( (m_inventar.RiskByCatNr(katalog.catnr) == null) ? (TableCell) new UncheckedCell() : new CheckedCell());
								else
									trow.AddCell( new UncheckedCell() );

								trow.AddCell( katalog.frage, false );
				
							}
						}

					}
				}
			}

			table.Columns[0].fixedwidth = 40;
			// The question column takes the page width minus 50. For example, a page width of 600
			// gives 550, which with the fixed 40 of the box column leaves 10 units spare.
			table.Columns[1].fixedwidth = (int) r.pagewidth - 50;

			TableStyles.DefaultTableFrame( table );

			table.Render( r.g );
		}

		public virtual void SetDocument(IDocument doc)
		{
			m_inventar = doc.Risikoinventar();
		}

		
	}

	[ReportAttribute("ReportRisikoCheckEmpty","Report RisikoCheck Empty")]
	public class ReportRisikoCheckEmpty : ReportRisikoCheck
	{
		public override void SetDocument(IDocument doc)
		{
			// Ignores the document entirely, so RenderTable takes the unchecked branch for every
			// row.
			m_inventar = null;
		}
	}

	public class CheckedCell : PictureCell
	{

		/// <summary>
		/// Each cell paints its own 16x16 checkbox bitmap once, at construction.
		/// </summary>
		public CheckedCell() : base(new Bitmap(16,16,System.Drawing.Imaging.PixelFormat.Format32bppArgb),"checked")
		{
			Graphics g = Graphics.FromImage(this.image);
			ControlPaint.DrawCheckBox(g,0,0,16,16,ButtonState.Checked);
			g.Dispose();
		}

		public static PictureCell Create(bool check)
		{
			if(check == false)
				return new UncheckedCell();
			else
				return new CheckedCell();
		}

	}

	public class UncheckedCell : PictureCell
	{

		public UncheckedCell() : base(new Bitmap(16,16,System.Drawing.Imaging.PixelFormat.Format32bppArgb),"unchecked")
		{
			Graphics g = Graphics.FromImage(this.image);
			ControlPaint.DrawCheckBox(g,0,0,16,16,ButtonState.Normal);
			g.Dispose();
		}

	}


}
