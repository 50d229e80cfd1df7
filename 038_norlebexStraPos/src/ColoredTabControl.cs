/*
 * Draws a row of tabs, one per string in items, and reports clicks on them. The constructor
 * measures each label to fix the per-tab widths and the control's size. OnPaint and OnMouseDown
 * both walk the same widths array and round the running edge the same way, so the drawn tabs and
 * the hit areas line up. The tab at index cursel is drawn sunken and bold. A click raises the
 * static TabClick event but does not change cursel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using Color = System.Drawing.Color;
using Font = System.Drawing.Font;
using Pens = System.Drawing.Pens;
using SmoothingMode = System.Drawing.Drawing2D.SmoothingMode;

namespace norlebex.StraPos
{
	public class ColoredTabControl : BaseControl
	{
		public delegate void TabClickEventHandler(int sel, object data);

		public string[] items;
		public int cursel;
		private float[] widths;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Handed unchanged to TabClick handlers together with the clicked tab index.
		/// </summary>
		public object Data { get; set; }

		public ColoredTabControl(string[] items, int cursel)
		{
			int height = 0;
			InitializeComponent();
			this.items = items;
			this.cursel = cursel;
			widths = new float[items.Length];
			using (Font font = new Font("Arial", 10f, FontStyle.Bold))
			{
				Graphics graphics = CreateGraphics();
				int totalWidth = 0;
				for (int i = 0; i < items.Length; i++)
				{
					// The label is measured in bold, the font the selected tab is drawn in, and 20
					// pixels of padding are added.
					widths[i] = graphics.MeasureString(items[i], font).Width + 20f;
					totalWidth = (int)Math.Round((double)totalWidth + (double)widths[i]);
					// The height is overwritten on each pass, so the control's height comes from
					// the last label measured, plus 4.
					height = (int)Math.Round((double)graphics.MeasureString(items[i], font).Height + 4.0);
				}
				graphics.Dispose();
				Size = new Size(totalWidth, height);
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		protected void DrawTab(Graphics g, RectangleF r, bool selected)
		{
			Border3DStyle style;
			Border3DSide sides = Border3DSide.Left | Border3DSide.Top | Border3DSide.Right;
			// Unselected tabs look raised and the selected one sunken; the bottom side is left
			// open.
			style = ((!selected) ? Border3DStyle.RaisedOuter : Border3DStyle.SunkenOuter);
			ControlPaint.DrawBorder3D(g, (int)Math.Round(r.Left), (int)Math.Round(r.Top), (int)Math.Round(r.Width), (int)Math.Round(r.Height), style, sides);
		}

		/// <summary>
		/// Draws a tab as a trapezoid with sides slanting in by 5 pixels, filled dark blue when
		/// selected and light steel blue otherwise.
		/// </summary>
		protected void DrawTab1(Graphics g, RectangleF r, bool selected)
		{
			PointF[] points = new[]
			{
				new PointF(r.Left, r.Bottom),
				new PointF(r.Left + 5f, r.Top),
				new PointF(r.Right - 5f, r.Top),
				new PointF(r.Right, r.Bottom)
			};
			if (!selected)
			{
				g.FillPolygon(Brushes.LightSteelBlue, points);
				g.DrawPolygon(Pens.DarkBlue, points);
			}
			else
			{
				g.FillPolygon(Brushes.DarkBlue, points);
				g.DrawPolygon(Pens.DarkBlue, points);
			}
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			BackColor = System.Drawing.SystemColors.Window;
			Name = nameof(ColoredTabControl);
			Size = new System.Drawing.Size(500, 21);
		}

		/// <summary>
		/// The event is static, so one handler list serves every ColoredTabControl, and Data is the
		/// per-instance value passed along.
		/// </summary>
		public static event TabClickEventHandler TabClick;

		protected override void OnMouseDown(MouseEventArgs e)
		{
			float right = 0f;
			int count = widths.Length;
			for (int i = 0; i < count; i++)
			{
				// With widths 50.4 and 60.3 the right edges are 50 and 110. A click at x=70 raises
				// TabClick with index 1, and a click beyond 110 raises nothing.
				right = (int)Math.Round((double)right + (double)widths[i]);
				if ((double)right <= (double)e.X)
				{
					continue;
				}
				TabClickEventHandler tabClick = ColoredTabControl.TabClick;
				tabClick?.Invoke(i, Data);
				break;
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			StringFormat format = new StringFormat
			{
				Alignment = StringAlignment.Center
			};
			e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
			int left = 0;
			int count = items.Length;
			using (format)
			using (Brush brush = new SolidBrush(Color.FromArgb(0, 25, 64)))
			using (Font font = new Font("Arial", 10f, FontStyle.Regular))
			using (Font boldFont = new Font("Arial", 10f, FontStyle.Bold))
			{
				for (int i = 0; i < count; i++)
				{
					RectangleF rectangleF = new RectangleF(left, 0f, widths[i], 20f);
					Font tabFont;
					if (i != cursel)
					{
						tabFont = font;
					}
					else
					{
						tabFont = boldFont;
						// The selected tab is moved down one pixel as well as drawn in bold.
						rectangleF.Y += 1f;
					}
					DrawTab(e.Graphics, rectangleF, i == cursel);
					// Text starts 3 pixels below the tab's top.
					rectangleF.Offset(0f, 3f);
					e.Graphics.DrawString(items[i], tabFont, brush, rectangleF, format);
					left = (int)Math.Round((double)left + (double)widths[i]);
				}
			}
		}
	}
}
