using System;
using System.Drawing;
using System.Drawing.Printing;

namespace Evdavik.Graph
{
    public class GraphGrid
    {
        public Margins margin;
        public SizeF Distance;

        protected Pen gridpen;

		public GraphGrid()
		{
			gridpen=new Pen(Color.LightGray,.5f);
			this.Distance=new SizeF(20,20);
		}

		public void Draw(Graphics g,RectangleF r)
		{
			// The IEEE remainder lies between minus and plus half a step; one step is added when it
			// is not positive, so the first line lies on r.Left or less than one step right of it.
			float start = (float)Math.IEEERemainder(r.Left, Distance.Width);
			if (start <= 0) start += Distance.Width;
			// Dividing by the horizontal scale keeps grid lines about half a pixel thick at any
			// zoom.
			using (System.Drawing.Drawing2D.Matrix m = g.Transform) gridpen.Width = .5f/m.Elements[0];
			for (float i = r.Left + Distance.Width - start; i < r.Right; i += Distance.Width)
			{
				g.DrawLine(gridpen, i, r.Top, i, r.Bottom);
			}

			start = (float)Math.IEEERemainder(r.Top, Distance.Height);
			if (start <= 0) start += Distance.Height;
			for (float i = r.Top + Distance.Height - start; i < r.Bottom; i += Distance.Height)
			{
				g.DrawLine(gridpen, r.Left,i, r.Right, i);
			}
		}
    }
}
