using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Text;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Elements.Table;

namespace norlebex.StraPos
{
	public class TreeCell : TableCell
	{
		private readonly TreeNode[] nodes;

		/// <summary>
		/// Each tree level is indented by 15. Connector lines run at half that, 7.5.
		/// </summary>
		private const float indent = 15;

		/// <summary>
		/// initialisiert die Zelle
		/// </summary>
		/// <param name="nodes">Wurzelknoten des darzustellenden Baumes</param>
		public TreeCell(TreeNode[] nodes)
		{
			this.nodes = nodes;
		}

		/// <summary>
		/// zeichnet die Zelle in das angegebene Graphics-Objekt an der angegebenen Position
		/// </summary>
		/// <param name="g">das Grafikobjekt in das gezeichnet werden soll</param>
		/// <param name="pos">Position an der gezeichnet werden soll</param>
		public override void Draw(Graphics g, Point pos)
		{
			RectangleF r = new RectangleF(pos.X, pos.Y, size.Width, size.Height);

			// The background fill requires a brush, so drawing without one fails early.
			if (brush == null)
				throw new InvalidOperationException("No Default Brush in Table");

			g.FillRectangle(brush, r.X, r.Y, r.Width, r.Height);

			if (TopFrame != null)
				g.DrawLine(TopFrame, r.X, r.Y, r.Right, r.Y);

			if (LeftFrame != null)
				g.DrawLine(LeftFrame, r.X, r.Y, r.X, r.Bottom);

			if (RightFrame != null)
				g.DrawLine(RightFrame, r.Right, r.Y, r.Right, r.Bottom);

			if (BottomFrame != null)
				g.DrawLine(BottomFrame, r.X, r.Bottom, r.Right, r.Bottom);

			// The text area is the cell minus its padding.
			r = new RectangleF(pos.X + LeftPadding, pos.Y + TopPadding, size.Width - LeftPadding - RightPadding, size.Height - TopPadding - BottomPadding);
			NodeDraw(g, nodes, r, null);
		}

		/// <summary>
		/// zeichnet den aufgegebenen Knoten rekursiv
		/// </summary>
		/// <param name="g">das zu verwendende Grafikobjekt</param>
		/// <param name="nodes">der zu zeichnende Knoten</param>
		/// <param name="target">das Zeichenrechteck auf das gezeichnet werden soll</param>
		/// <param name="childs">die Reihe der y-Positionen der unmittelbaren Kinder</param>
		/// <returns></returns>
		private SizeF NodeDraw(Graphics g, TreeNode[] nodes, RectangleF target, List<float> childs)
		{
			SizeF result = new SizeF(0, 0);
			int I = nodes.Length - 1;
			SizeF h;

			using (Brush b = new SolidBrush(textcolor))
			using (Font f = font())
			{
				Pen p = new Pen(Color.Black, 0.5f);
				p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;

				using (Pen pn = p)
				{
					for (int i = 0; i <= I; i++)
					{
						h = g.MeasureString(nodes[i].Text, f);
						result.Height += h.Height;
						result.Width = Math.Max(result.Width, h.Width);

						// Records each row's vertical centre so the parent can draw connector
						// lines to it.
						if (childs != null)
							childs.Add(target.Y + h.Height / 2);
						g.DrawString(nodes[i].Text, f, b, target);
						target.Y += h.Height;
						target.Height -= h.Height;
						if (nodes[i].Nodes.Count > 0)
						{
							TreeNode[] cn = new TreeNode[nodes[i].Nodes.Count];
							nodes[i].Nodes.CopyTo(cn, 0);
							List<float> cc = new List<float>();
							// Children are drawn one indent further in, and their row centres are
							// collected in cc.
							h = NodeDraw(g, cn, new RectangleF(target.X + indent, target.Y, target.Width - indent, target.Height), cc);
							if (cc.Count > 0)
							{
								// A dotted vertical line runs down to the last child's centre,
								// with a horizontal stub to each child that ends 2 before the
								// child's text.
								g.DrawLine(pn, target.X + 7.5f, target.Y, target.X + 7.5f, cc[cc.Count - 1]);
								for (int j = 0, J = cc.Count - 1; j <= J; j++)
									g.DrawLine(pn, target.X + 7.5f, cc[j], target.X + indent - 2, cc[j]);
							}
							target.Y += h.Height;
							target.Height -= h.Height;
							result.Height += h.Height;
							result.Width = Math.Max(result.Width, h.Width);
						}
					}
				}
			}

			return result;
		}

		/// <summary>
		/// ermittelt die gesamte Größe des darzustellenden Baums
		/// </summary>
		/// <param name="g">das Grafikobjekt in dem gerendert werden soll</param>
		/// <param name="nodes">der Wurzeleintrag der dargestellt werden soll (kann null sein)</param>
		/// <returns></returns>
		private SizeF NodeSize(Graphics g, TreeNode[] nodes)
		{
			SizeF result = new SizeF(0, 0);
			using (Font f = font())
				for (int i = 0; i < nodes.Length; i++)
				{
					SizeF h = g.MeasureString(nodes[i].Text, f);
					result.Height += h.Height;
					result.Width = Math.Max(result.Width, h.Width);

					if (nodes[i].Nodes.Count > 0)
					{
						// Child width includes the indent, matching the offset NodeDraw uses.
						h = NodeSize(g, nodes[i].Nodes.Cast<TreeNode>().ToArray());
						result.Height += h.Height;
						result.Width = Math.Max(result.Width, h.Width + indent);
					}
				}
			return result;
		}

		/// <summary>
		/// ermittelt die tatsächliche Größe der Zelle
		/// </summary>
		/// <param name="g">das Grafikobjekt in das gezeichnet werden soll</param>
		/// <param name="width">die volle Breite der Spalte, falls diese nicht von der Zelle benötigt wird wird ein Objekt vom Typ NotNeededWidth geworfen</param>
		/// <returns>die benötigte Größe</returns>
		public override Size Render(Graphics g, TableColumnWidth width)
		{
			SizeF measure = NodeSize(g, nodes);

			// Without a fixed width, the size is the measured tree plus padding plus 1, capped at
			// maxwidth. It is never narrower than the column's realwidth, and it widens the column
			// when needed. Example: measure 100 with padding 4 + 4 gives width 109.
			if (width.fixedwidth <= 0)
			{
				if (width.maxwidth <= 0)
					size = new Size(
						(int)Math.Round(measure.Width + LeftPadding + RightPadding + 1),
						(int)Math.Round(measure.Height + TopPadding + BottomPadding)
					);
				else
					size = new Size(
						Math.Min((int)Math.Round(measure.Width + LeftPadding + RightPadding + 1), width.maxwidth),
						(int)Math.Round(measure.Height + TopPadding + BottomPadding)
					);

				if (size.Width < width.realwidth)
					size.Width = width.realwidth;

				// Makes later cells in the same column at least as wide as this one.
				width.realwidth = Math.Max(width.realwidth, size.Width);
			}
			else
				size = new Size(width.fixedwidth, (int)Math.Round(measure.Height + TopPadding + BottomPadding));
			return size;
		}
	}
}
