using System;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Nodes;
using teldarel.data;
using teldarel.data.erfolgspotentiale;
using Quickcheck = teldarel.data.erfolgspotentiale.definition.Quickcheck;

namespace norlebex.EP
{
	/// <summary>
	/// Edit page of the success potentials: an explaining text on top and below it a table with
	/// one row per perspective and its rating (recalcChartRows); derived pages add rows for their
	/// questions. PageDown moves on to the next page (Proceed).
	/// </summary>
	public class EPNodeEdit : FormNode
	{
		/// <summary>Table of the page; rows can be added and removed.</summary>
		public class EPTable : TableDef
		{
			public int cellpadding = 2;
			public int rowcount() => rows.Count;
			public new Edit.TableRow AddRow() { var r = new Edit.TableRow(); AddRow(r); return r; }
			public void Remove(int index) { if (index >= 0 && index < rows.Count) rows.RemoveAt(index); }
		}

		/// <summary>Shows the page's table.</summary>
		public class EPChartControl : Control
		{
			public EPTable Chart { get; } = new EPTable();
			public bool ShowGridLines { get; set; } = true;

			public EPChartControl() { SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true); BackColor = Color.White; }

			public void UpdateSize()
			{
				using (var g = CreateGraphics()) Size = Chart.Render(g) + new Size(2 * Chart.cellpadding, 2 * Chart.cellpadding);
			}

			protected override void OnPaint(PaintEventArgs e)
			{
				base.OnPaint(e);
				Chart.Render(e.Graphics);
				Chart.Draw(e.Graphics, new Point(Chart.cellpadding, Chart.cellpadding));
				if (ShowGridLines) e.Graphics.DrawRectangle(Pens.LightGray, 0, 0, Width - 1, Height - 1);
			}

			/// <summary>Hands a click to the clicked cell's Click (Edit.TableCell).</summary>
			protected override void OnMouseClick(MouseEventArgs e)
			{
				base.OnMouseClick(e);
				var pt = new Point(e.X - Chart.cellpadding, e.Y - Chart.cellpadding);
				var hit = Chart.CellFromPoint(pt);
				var cell = hit?.cell as Edit.TableCell;
				if (cell?.Click == null) return;
				using (var g = CreateGraphics())
					cell.Click((pt.X - Chart.CellRect(hit.pos).X - cell.LeftPadding) / g.MeasureString(cell.text, cell.font()).Width);
			}
		}

		protected Quickcheck definition;
		protected Evdavik.Controls.TextLabel roottextcontrol;
		protected readonly Panel formpanel = new Panel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = Color.White };
		protected readonly EPChartControl chartcontrol = new EPChartControl();

		/// <summary>The overview page of all perspectives.</summary>
		public FormNode Overview { get; set; }
		/// <summary>The page PageDown leads to.</summary>
		public TreeNode Proceed { get; set; }
		public Font Font { get; set; } = SystemFonts.DefaultFont;

		protected IDocument doc => m_document;

		public EPNodeEdit()
		{
			definition = EPExtension.QCDefinition;
			formpanel.Controls.Add(chartcontrol);
		}

		public override Control control() => formpanel;

		protected void Form_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.PageDown && Proceed?.TreeView != null)
			{
				Proceed.TreeView.SelectedNode = Proceed;
				e.Handled = true;
			}
		}

		/// <summary>Rebuilds the table: a header and one row per perspective with its rating (1..5).</summary>
		protected void recalcChartRows(bool withheader = true)
		{
			var table = chartcontrol.Chart;
			table.rows.Clear();
			if (definition == null || doc == null) return;
			var ep = doc.Get(UP.EP);
			if (withheader)
			{
				var head = table.AddRow();
				head.AddCell(Text ?? string.Empty, false).bold = true;
				head.AddCell(string.Empty, false);
			}
			foreach (var p in definition.perspektiven)
			{
				var row = table.AddRow();
				row.AddCell(p.bezeichnung, false);
				var rating = ep?.get_perspektive(p.nr)?.PerspektivenRating(definition, ep.EPGewichte) ?? float.NaN;
				row.AddCell(float.IsNaN(rating) ? "-" : rating.ToString("0.0"), true);
			}
		}

		/// <summary>Graph of an answer for a table cell: five marks, the chosen one (0..4) filled, e.g. "○○●○○"; all empty for no answer.</summary>
		protected string probegraph(int answer)
		{
			var c = new char[5];
			for (int i = 0; i < 5; i++) c[i] = i == answer ? '●' : '○';
			return new string(c);
		}

		/// <summary>Places the text on top and the table below it.</summary>
		protected void InitializeControls()
		{
			var top = 0;
			if (roottextcontrol != null)
			{
				roottextcontrol.Width = Math.Max(200, formpanel.ClientSize.Width - 10);
				roottextcontrol.Height = Math.Max(60, roottextcontrol.Height);
				top = roottextcontrol.Bottom + 10;
			}
			chartcontrol.Location = new Point(0, top);
			chartcontrol.UpdateSize();
			chartcontrol.Invalidate();
		}
	}
}
