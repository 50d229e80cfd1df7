/*
 * Lays out four RenderScorecard tables (S, G, W, K) in three horizontal bands separated by dashed
 * lines. Table S sits centered on top, G and W side by side in the middle, and K centered at the
 * bottom. render must run before Draw, since it sets the band height h and the bounds that Draw
 * uses. ScoreCardLine shows two scorecards in one landscape line with equal height.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using Evdavik.Render;
using norlebex.StraPos;
using Evdavik;

namespace norlebex.StraPos
{
	public class ScoreCard : RenderInfo
	{
		protected RectangleF bounds;
		protected int h; // Höhe der Kärtchen
		protected RenderScorecard[] tables;
		protected float _scale;

		public override float PrintScale
		{
			get
			{
				// Before a print layout sets it, _scale is 0, and the scale is then 1.
				if(_scale == 0)
					return 1;
				return _scale;
			}
		}

		public override SizeF size
		{
			get {
				return new SizeF(bounds.Right, bounds.Bottom);
			}
		}

		public ScoreCard() 
		{
			tables = new RenderScorecard[4];
			tables[0] = new RenderScorecard("S", true);
			tables[1] = new RenderScorecard("G", true);
			tables[2] = new RenderScorecard("W", true);
			tables[3] = new RenderScorecard("K", true);
			padding.Bottom = 20;
			Selectable = true; 
		}

		public override void Draw(Graphics g, int page, bool print)
		{
			g.SmoothingMode = SmoothingMode.AntiAlias;

			Pen dash = new Pen(Color.Blue, 3);
			dash.DashStyle = DashStyle.Dash;

			g.FillRectangle(Brushes.AliceBlue, 0, 0, size.Width, h * 3);
			g.DrawRectangle(Pens.Blue, 0, 0, size.Width, h * 3);

			// Arrange the four tables
			float tw = tables[1].size.Width + 3;
			int deltaW = (int)Math.Round(tw); // Hor. Verschiebung der Zeile 2 & 3
			// deltaW is the x of the vertical divider. A card narrower than G plus W keeps the
			// divider right after G.
			if (size.Width > tables[1].size.Width + tables[2].size.Width + 6)
				deltaW = (int)Math.Round(size.Width / 2 + 3);
			var savestate = g.Save();
			g.TranslateTransform((int)Math.Round(Math.Max(0, size.Width / 2 - tables[0].size.Width / 2)), 1);
			tables[0].Draw(g, page, print);
			int deltaW1 = (int)Math.Round(Math.Max(0, size.Width / 4 - tables[1].size.Width / 2));
			g.TranslateTransform(-(int)Math.Round(Math.Max(0, size.Width / 2 - tables[0].size.Width / 2)) + 1 + deltaW1, h + 2);
			tables[1].Draw(g, page, print);
			int deltaW2 = (int)Math.Round(Math.Max(0, size.Width / 4 - tables[2].size.Width / 2));
			g.TranslateTransform(-deltaW1 + deltaW + 2 + deltaW2, 0);
			tables[2].Draw(g, page, print);
			// This brings K to x = 1 + width/2 - K width/2 in the third band, with no clamp at 0.
			g.TranslateTransform((0 - deltaW2 - deltaW - 2 + size.Width / 2 - tables[3].size.Width / 2), h);
			tables[3].Draw(g, page, print);
			// Restores the untranslated transform so the dashed lines are drawn in card
			// coordinates.
			g.Restore(savestate);

			g.DrawLine(dash, 0, h, size.Width, h);
			g.DrawLine(dash, 0, 2 * h, size.Width, 2 * h);
			g.DrawLine(dash, deltaW, h, deltaW, 2 * h);
			dash.Dispose();
		}

		public override void render(RenderLayoutArgs r)
		{
			// Each table is laid out to half the page width; the full width is restored
			// afterwards.
			r.pagewidth /= 2;
			tables[0].render(r);
			tables[1].render(r);
			tables[2].render(r);
			tables[3].render(r);
			r.pagewidth *= 2;
			h = 0;
			for (int i = 0; i <= 3; i++)
				h = (int)Math.Round(Math.Max(h, tables[i].size.Height));
			// h is the tallest table plus 5, e.g. tables 80, 95, 90 and 70 high give 100.
			h = h + 5;
			// The card is at least as wide as the page and never narrower than G and W side by
			// side plus 6.
			float w = Math.Max(r.pagewidth, (float)(tables[1].size.Width + tables[2].size.Width + 6));
			float d = h * 2 + 3;
			bounds = new RectangleF(0, 0, w, d + tables[3].size.Height);
			if(r.printing)
				_scale = r.pagewidth / bounds.Width;
		}

		public void SetData(Strategieinventar si, Strategien katalog)
		{
			tables[0].SetData(si, katalog);
			tables[1].SetData(si, katalog);
			tables[2].SetData(si, katalog);
			tables[3].SetData(si, katalog);
		}
	}

	public class ScoreCardLine : LineRenderInfo
	{
		public ScoreCardLine(RenderInfo[] r)
			: base(r, Evdavik.Render.LineRenderInfo.Flags.SameHeight)
		{
			Landscape = true;
		}
		
		public void SetData(Strategieinventar si, Strategien katalog)
		{
			((RenderScorecard)item(0)).SetData(si, katalog);
			((RenderScorecard)item(1)).SetData(si, katalog);
		}
	}
}
