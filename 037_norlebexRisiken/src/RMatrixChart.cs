/*
 * Draws a risk matrix on log-scaled axes. SetData copies the relevance class limits into prozente,
 * turns each legend risk into a point, scales both axes from risikorelevanz.wert times those
 * limits, clamps the points' log values into the axis ranges and merges points that would overlap
 * on screen. DrawChart then paints coloured relevance bands from the lower-left corner, and
 * DrawChartOnTop draws each point as a circle labelled with its risk number. The Y axis uses wert
 * times each limit; the X axis uses the same product divided by 12.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using Evdavik.Elements.Chart;

namespace norlebex.Risiken
{
	public class RMatrixChart : ChartDef
	{
		protected List<pointdata> m_data;
		
		public RMatrixChart()
		{   
			m_data  = new List<pointdata>();
		}
		/// <summary>
		/// Factors that are multiplied by risikorelevanz.wert to give the band limits. Index 0 is
		/// the low end of both axes and index 5 is the high end. SetData overwrites every entry.
		/// </summary>
		private readonly float[] prozente = new float[]{0.025f,0.1f,0.3f,1f,3f,5f};
		
		protected class pointdata
		{
			public pointdata(float x,float y,teldarel.data.RisikoLegende r)
			{
				this.x = x;
				this.y = y;
				this.risk = r;
				this.radius = 7;
			}
			
			/// <summary>
			/// Starts at 7 and grows by one for each point merged into this one in SetData.
			/// </summary>
			public float radius;
			public teldarel.data.RisikoLegende risk;
			public float x;
			public float y;
		}
		
		protected teldarel.data.RisikoRelevanz risikorelevanz;
		
		
		/// <summary>
		/// True when no relevance is set or its value is zero or negative; these are the cases in
		/// which ScaleXAxis and ScaleYAxis fall back to fixed ranges.
		/// </summary>
		public bool betriebsergebniserror
		{
			get{return (risikorelevanz==null || risikorelevanz.wert<=0);}
		}
		/// <summary>
		/// True when the factors do not strictly ascend. For example, 0.1 followed by 0.1 gives
		/// true.
		/// </summary>
		public bool prozenteerror
		{
			get{
				for(int i=0;i<=prozente.Length-2;i++)
				{
					if(prozente[i]>=prozente[i+1])
						return true;
				}
				return false;
			}
		}
		
		protected override void DrawChart(Graphics g)
		{   
			// Nothing is painted when the value is zero, because every band limit would be the log
			// of zero.
			if(risikorelevanz.wert!=0)
            {
				Brush[] b = new Brush[]{Brushes.Green,Brushes.YellowGreen,Brushes.Gold,Brushes.Orange,Brushes.OrangeRed};
				
				
				// Farben für die Risikorelevanzklassen Links unten !!!
				Point[] pt = new Point[3];
				for (int j = 0; j <= 2; j++) {
					pt[j] = new Point(0, 0);
				}
				pt[0].X=(int)Math.Round(chartrect.Left);
				pt[0].Y=(int)Math.Round(chartrect.Bottom);
				
				pt[1].X=(int)Math.Round(chartrect.Left);
				pt[2].Y=(int)Math.Round(chartrect.Bottom);
				
				int i = 5;
				
				// The top band (index 5, OrangeRed) is a rectangle starting at the left edge. Its
				// height runs between the Y limits for factors 5 and 0, and its width reaches the
				// X limit for factor 5.
				RectangleF rr = new RectangleF(
					chartrect.Left,
					chartrect.Top+YAxis.ScaleValue((float)Math.Log(risikorelevanz.wert*prozente[i])),
					XAxis.ScaleValue((float)Math.Log(risikorelevanz.wert*prozente[i]/12.0)),
					YAxis.ScaleValue((float)Math.Log(risikorelevanz.wert*prozente[0]))-YAxis.ScaleValue((float)Math.Log(risikorelevanz.wert*prozente[i]))
				);
				g.FillRectangle(b[i-1],rr);g.DrawRectangle(Pens.Black,rr.Left,rr.Top,rr.Width,rr.Height);
				// Triangles for bands 4 down to 1 are painted over it in turn. Each one cuts the
				// left edge at its Y limit and the bottom edge at its X limit, and a black line
				// marks the boundary.
				for (i = 4; i >0; i--)
                {
					pt[1].Y=(int)Math.Round(chartrect.Top+YAxis.ScaleValue((float)Math.Log(risikorelevanz.wert*prozente[i])));
					pt[2].X=(int)Math.Round(chartrect.Left+XAxis.ScaleValue((float)Math.Log(risikorelevanz.wert*prozente[i]/12.0)));
					g.FillPolygon(b[i-1],pt);g.DrawLine(Pens.Black,pt[1],pt[2]);
				}
            }
		}
		
		protected override void DrawChartOnTop(Graphics g)
		{   
			Font f = new Font("Arial",8,FontStyle.Regular);
			SizeF s = g.MeasureString("88",f);
			StringFormat sf = new StringFormat();
			sf.Alignment=StringAlignment.Center;
			foreach (pointdata item in m_data) {
				
				// ScaleValue gives the offset from the plot's left or top edge. Subtracting the
				// radius centres the circle on the point.
				RectangleF rc = new RectangleF(
					chartrect.Left+XAxis.ScaleValue(item.x)-item.radius,
					chartrect.Top+YAxis.ScaleValue(item.y)-item.radius,
					2*item.radius,
					2*item.radius);
				
				g.FillEllipse(Brushes.DarkBlue,rc);
				g.DrawEllipse(Pens.Black,rc);
				// With radius 7 the box is 14 high, so a text height of 12 moves it down by 1. A
				// taller text instead enlarges the box and moves it up by half the difference.
				if(rc.Height>s.Height)
					rc.Y+=(float)((rc.Height-s.Height)/2.0);
				if(rc.Height<s.Height)
				{
					rc.Y-=(float)((s.Height-rc.Height)/2.0);
					rc.Height=s.Height;
				}
				rc.X-=50;
				rc.Width+=100;
				
				if(item.risk!=null)
            		g.DrawString(item.risk.nr.ToString(),f,Brushes.White,rc,sf);
			}
			f.Dispose();
			sf.Dispose();
			
		}
		
		/// <summary>
		/// The ticks cover factors 0 to 4 and are labelled with the unlogged amount. For example,
		/// wert 1,200,000 and factor 0.1 give a tick at log(10,000) labelled 10,000.
		/// </summary>
		public override void ScaleXAxis()
		{
			XAxis.ticklabels.Clear();
			if(risikorelevanz.wert>0)
			{
				XAxis.maxvalue = (float)Math.Log(risikorelevanz.wert*prozente[5]/12.0);
				XAxis.minvalue = (float)Math.Log(risikorelevanz.wert*prozente[0]/12.0);
				XAxis.majortick = 0;
				for (int i = 0; i <=4; i++)
                {
					double v = risikorelevanz.wert*prozente[i]/12.0;
					XAxis.ticklabels.Add(Math.Log(v),v.ToString("#,##0"));
				}
			}
			else
			{
				XAxis.minvalue = 0;
				XAxis.maxvalue = 5;
				XAxis.majortick = 0;
			}
		}
		
		public override void ScaleYAxis()
		{
			YAxis.ticklabels.Clear();
			if(risikorelevanz.wert>0)
			{
				YAxis.maxvalue = (float)Math.Log(risikorelevanz.wert*prozente[5]);
				YAxis.minvalue = (float)Math.Log(risikorelevanz.wert*prozente[0]);
				YAxis.majortick = 0;
				
				for (int i = 0; i <=4; i++)
                {
					double v = risikorelevanz.wert*prozente[i];
					YAxis.ticklabels.Add(Math.Log(v),v.ToString("#,##0"));
				}
			}
			else
			{ 
				// The fallback range is 0 to 0, so every point is clamped to 0 on this axis.
				YAxis.minvalue=0;
				YAxis.maxvalue=0;
				YAxis.majortick = 0;
			}
		}
		
		public void SetData(Legende legende, teldarel.data.RisikoRelevanz risikorelevanz)
		{
			// Factor 0 is the log-scale minimum; factors 1 to 5 are the upper limits of relevance
			// classes 1 to 5.
			prozente[0] = (float)risikorelevanz.LogScaleMin();
			for (int i = 1; i <= 5; i++) {
				prozente[i] = (float)risikorelevanz.RelevanzObergrenze(new teldarel.data.relevanz(i));
			}
			m_data = new List<pointdata>();
			
			foreach (teldarel.data.RisikoLegende r in legende.legende) {
				m_data.Add(new pointdata((float)r.ew,(float)r.hsw,r));
			}
			// The relevance must be stored before scaling, because both Scale methods read it. The
			// axes must be scaled before the loop below clamps points to their ranges.
			this.risikorelevanz = risikorelevanz;
			ScaleYAxis();
			ScaleXAxis();
			
			foreach (pointdata item in m_data) {
				// Only positive values are logged. Zero or negative values are clamped as they
				// are.
				if(item.y>0)
					item.y=(float)Math.Log(item.y);
				if(item.x>0)
					item.x=(float)(Math.Log(item.x));
				if(item.y<YAxis.minvalue) item.y=YAxis.minvalue;
				if(item.y>YAxis.maxvalue) item.y=YAxis.maxvalue;
				if(item.x<XAxis.minvalue) item.x=XAxis.minvalue;
				if(item.x>XAxis.maxvalue) item.x=XAxis.maxvalue;
			}
			
			// setze Kugeln zusammen
			double radiusquad = Math.Sqrt(18);
			// Points closer on screen than the square root of 18 (about 4.24) are merged: the
			// earlier point grows and the later one is removed, so its number is no longer drawn.
			// j is not advanced after RemoveAt, because the next point has moved into slot j.
			for (int i = 0; i < m_data.Count-1; i++) {
				float x1 = XAxis.ScaleValue(m_data[i].x);
				float y1 = YAxis.ScaleValue(m_data[i].y);
				for (int j = i+1; j < m_data.Count; ) {
					float delta_x = x1 - XAxis.ScaleValue(m_data[j].x);
					float delta_y = y1 - YAxis.ScaleValue(m_data[j].y);
					double delta = (float)Math.Sqrt(delta_x*delta_x+delta_y*delta_y);
				
					if(delta<radiusquad)
					{
						m_data[i].radius++;
						m_data.RemoveAt(j);
					}
					else
						j++;
				}
			}
		}
	}
}
