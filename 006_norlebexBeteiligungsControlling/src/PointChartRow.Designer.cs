namespace norlebex.BeteiligungsControlling
{
    using Evdavik.Elements.Chart;
    using System;
    using System.Drawing;

    public class PointChartRow : ChartRow
    {
        private float[] _pointsize;

        public float[] pointsize
        {
            get
            {
                return this._pointsize;
            }
            set
            {
                this._pointsize = value;
            }
        }

        public override int Length
        {
            get
            {
                return base.Length;
            }
            set
            {
                base.Length = value;
                if (this.pointsize != null)
                {
                    float[] resized = new float[value];
                    Array.Copy(this.pointsize, resized, Math.Min((int)value, (int)this.pointsize.Length));
                    this.pointsize = resized;
                }
                else
                {
                    this.pointsize = new float[value];
                }
            }
        }

        public override void Draw(Graphics g, ChartScale c)
        {
            for (int i = 0; i < this.Length; i++)
            {
                if ((!double.IsNaN(this.points[i].xvalue) && !double.IsNaN(this.points[i].yvalue)) && (!double.IsInfinity(this.points[i].yvalue) && !double.IsInfinity(this.points[i].xvalue)))
                {
                    double x = Math.Min(c.x.maxvalue, Math.Max(c.x.minvalue, this.points[i].xvalue));
                    double y = Math.Min(c.y.maxvalue, Math.Max(c.y.minvalue, this.points[i].yvalue));
                    PointF loc = new PointF((float)c.ScaleX(x), (float)c.ScaleY(y));
                    DataCircle.DrawBall(i, g, loc, 2f * this.pointsize[i]);
                }
            }
        }
    }
}
