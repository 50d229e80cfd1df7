/*
 * Renders a bank rating as a three-column table and registers the extension that supplies the bank
 * question catalog. RenderBankenrating gets its rating through SetDocument, which must run before
 * RenderTable. It reads the questions from BankExtension's lazily loaded static catalog.
 * RenderTable builds the rows and renders once to measure, then widens the middle column to the
 * page width, evens out question row heights and renders again.
 */
using System.Drawing;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Elements.Table;
using teldarel.data;
using Services = Evdavik.Services;

namespace norlebex.BankBranche
{
	public class RenderBankenrating : TableRenderInfo, IRenderDocument
	{
		rating bankenrating;

		public RenderBankenrating()
		{
		}

		public override bool DisableCopy()
		{
			return true;
		}

		public override void RenderTable(RenderLayoutArgs r)
		{
			// Fails fast when SetDocument has not supplied a rating for the bank member.
			if (bankenrating == null)
				throw new System.ArgumentNullException("RenderBankenrating-br");
			table = new TableDef();
			table.align = ContentAlignment.TopLeft;
			ILocalizeString catalog = Services._CentralServices.Translator(Central.Instance);
			TableRow tr = table.AddRow();
			tr.CopyProperties(TableStyles.Title);
			tr.AddCell(catalog["BB.Bank"]).colspan = 3;
			TableCell tc = table.AddRow().AddCell(" ");
			tc.colspan = 3;
			tc.CopyProperties(TableStyles.Header);
			Branchenfragenkatalog bbkatalog = BankExtension.bankenfragenkatalog;
			
			Brush[] ebrush = new Brush[] { Brushes.White, Brushes.LightGray };
			Ball dot = new Ball(Color.LightBlue, Color.Blue);
			int rcount = 0;
			foreach(BranchenFrage fra in bbkatalog.fragen) {
				TableRow tr2 = table.AddRow();
				// Row backgrounds alternate: the first question row is white, the second light
				// gray, and so on.
				tr2.brush = ebrush[rcount++ % 2];
				tr2.AddCell(fra.titel);
				// The option stored for the question is looked up by its number and negated before
				// the rating cell receives it.
				tr2.AddCell(new RatingCell(dot, 0-bankenrating.GetOption((int)fra.nr), -4f, 0, true, 12f)).colspan = 2;
			}
			tc = table.AddRow().AddCell(" ");
			tc.colspan = 3;
			tc.CopyProperties(TableStyles.Header);
			tr = table.AddRow();
			tr.AddCell(catalog["BB.GesamtBank"]).bold = true;
			tr.AddCell(new RatingCell(dot, (float)(0-bankenrating.gesamt(true, BankExtension.bankenfragenkatalog)), -5f, -1f, true, 12f)).colspan = 2;
			tr.TopPadding = 4;
			tr.BottomPadding = 4;
			tr = table.AddRow();
			tr.AddCell();
			tr.AddCell(catalog["BB.negativ"]).align = ContentAlignment.MiddleLeft;
			tr.AddCell(catalog["BB.positiv"]).align = ContentAlignment.MiddleRight;
			table.Columns[1].minwidth = 50;
			table.Columns[2].minwidth = 50;
			table.Columns[0].fixedwidth = 300;
			table.Render(r.g);
			// The first render only measures. If the table is narrower than the page, column 1
			// takes up the gap; for example, a table 400 wide on a 500 page adds 100 to that
			// column.
			if (table.size.Width < r.pagewidth)
				table.Columns[1].fixedwidth = (int)System.Math.Round(table.Columns[1].realwidth + r.pagewidth - table.size.Width);
			int maxheight = 0;
			// Rows 0 and 1 are the title and a spacer, and the last three rows are a spacer, the
			// total and the legend, so indices 2 to RowCount-4 are exactly the question rows. With
			// 3 questions RowCount is 8 and i runs from 2 to 4.
			for (int i = 2; i <= table.RowCount() - 4; i++)
				maxheight = System.Math.Max(maxheight, table.rows[i].height);
			for (int i = 2; i <= table.RowCount() - 4; i++)
				table.rows[i].minheight = maxheight;
			table.Render(r.g);
			table.KeepAllTogether();
		}

		private void SetData(rating bankenrating)
		{
			this.bankenrating = bankenrating;
		}

		public void SetDocument(IDocument doc)
		{
			SetData(doc.Get(UP.Bank));
		}
	}

	[Extension(
		"Bank",
		"Bankenrating"
		)]
	[ConfigFile(
		"TELDAREL.Bankenfragen",
		"Bankenfragen-Katalog",
		typeof(Branchenfragenkatalog)
		)]
	public class BankExtension : Extension
	{
		#region Static

		static Branchenfragenkatalog _bkkatalog;

		public static Branchenfragenkatalog bankenfragenkatalog
		{
			get {
				// The catalog is loaded on first access and cached statically, so CheckGewichte
				// runs only on that first load.
				if (_bkkatalog == null) {
					_bkkatalog = Services._CentralServices.Catalog(Central.Instance).Get<Branchenfragenkatalog>("TELDAREL.Bankenfragen");
					if (_bkkatalog == null)
						throw new System.NotSupportedException("Bankenfragenkatalog nicht eingebunden");
					_bkkatalog.CheckGewichte();
				}
				return _bkkatalog;
			}
		}

		#endregion // Static

		public BankExtension()
		{
			AddSpecification(UP.Bank.DefaultSpecification("bankenrating", new DefaultOverwriteMerger(UP.Bank, "Bankenrating", EP.EPExtension.UProfilMergerGroup.MergeID)));
			m_DisplayName = "TELDAREL Bankenrating";
		}

		public override void AfterLoadObject(IDocumentMember de)
		{
			((rating)de.DataObject).update(bankenfragenkatalog);
		}
	}
}
