using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik.Elements.Table
{
	// -------------------------
	// Spaltenbeschreibung
	// -------------------------
	public class Column : CellFormat
	{
		private float m_width;
		private string m_name;

		// Konstruktion einer Spalte
		public Column()
			: base()
		{
			m_width = 20f;
			contentalign = StringAlignment.Near;
		}

		public Column(string Name,int Width,StringAlignment Align)
			: base()
		{
			m_width = Width;
			contentalign = Align;
			m_name = Name;
		}

		// Breite und Name als Eigenschaft
		public float width
		{
			get {return m_width;}
			set
			{
				m_width = value;
				OnPropertyChanged(CellProp.width);
			}
		}

		public float height
		{
			// Shares m_width with width; setting either changes both, only the raised event
			// differs.
			get {return m_width;}
			set
			{
				m_width = value;
				OnPropertyChanged(CellProp.height);
			}
		}

		// Textausrichtung
		public StringAlignment contentalign
		{
			get;
			set;
		}

		// Name
		public string name
		{
			get {return m_name;}
			set
			{
				m_name = value;
				// A name change is reported as CellProp.value.
				OnPropertyChanged(CellProp.value);
			}
		}

		// gibt die optimale Breite zurück (Name ist im Draw/Aligment etc abgelegt), Angabe der Pixelbreite
		public float OptimalWidth(Graphics g)
		{
			// mit 2000 als Espacing breite (höchster Wert bis hier getestet vom Framework)
			if (WordWrap)
			{
				using (StringFormat stf = new StringFormat())
				{
					stf.Alignment = contentalign;
					// 2000 is the layout width for wrapped measuring; the added 4 plus left and right
					// padding give the total pixel width.
					return g.MeasureString(m_name,Font,2000,stf).Width + LeftPadding + RightPadding + 4;
				}
			}
			else
			{
				return g.MeasureString(m_name,Font).Width + LeftPadding + RightPadding + 4;
			}
		}

		// dto mit max lines
		public float OptimalWidth(Graphics g,int maxlines)
		{
			if (WordWrap)
			{
				using (StringFormat stf = new StringFormat())
				{
					stf.Alignment = contentalign;
					// maxlines nur beachten wenn der Text Zeichen wie space, tab, minus, punkt enthält
					if (m_name == null || m_name.IndexOfAny(new char[]{' ','\t','-','.'}) < 0)
						maxlines = 0;

					if (maxlines == 0)
					{
						// MeasureString ohne Begrenzung
						SizeF s = g.MeasureString(m_name,Font,2000,stf);
						return s.Width + LeftPadding + RightPadding + 4;
					}
					else
					{
						float width = 0;
						// The box is maxlines text lines high, measured with "Ag" to cover ascenders
						// and descenders.
						float height = maxlines * g.MeasureString("Ag",Font).Height;
						SizeF s,s1 = new SizeF(width,height);
						int fit,l;
						// The width grows in 10-pixel steps until all characters fit within maxlines,
						// for example three lines of 14 px give a 42 px box.
						do
						{
							s1.Width += 10;
							s = g.MeasureString(m_name,Font,s1,stf,out fit,out l);
							// diese Bedingung berücksichtigt auch mehr Zeilen als Zeichen
						} while ((fit < m_name.Length) || (l > maxlines));
						return s.Width + LeftPadding + RightPadding + 4;
					}
				}
			}
			else
			{
				SizeF s = g.MeasureString(m_name,Font);
				return s.Width + LeftPadding + RightPadding + 4;
			}
		}

		// optimale Höhe für wordwrap
		public float OptimalHeight(Graphics g)
		{
			if (WordWrap)
			{
				using (StringFormat stf = new StringFormat())
				{
					stf.Alignment = contentalign;
					// Measures wrapped at the column width truncated to whole pixels.
					return g.MeasureString(m_name,Font,(int)m_width,stf).Height + TopPadding + BottomPadding + 4;
				}
			}
			else
			{
				return g.MeasureString(m_name,Font).Height + TopPadding + BottomPadding + 4;
			}
		}

		// optimale Höhe für wordwrap mit maximalen Zeilen
		public float OptimalHeight(Graphics g,int maxlines)
		{
			if (WordWrap)
			{
				using (StringFormat stf = new StringFormat())
				{
					stf.Alignment = contentalign;
					// maxlines nur beachten wenn der Text Zeichen wie space, tab, minus, punkt enthält
					if (m_name == null || m_name.IndexOfAny(new char[]{' ','\t','-','.'}) < 0)
						maxlines = 0;

					if (maxlines == 0)
					{
						return g.MeasureString(m_name,Font,(int)m_width,stf).Height + TopPadding + BottomPadding + 4;
					}
					else
					{
						// With a line limit the height is fixed to maxlines text lines, regardless of
						// how many the text really needs.
						return maxlines * g.MeasureString("Ag",Font).Height + TopPadding + BottomPadding + 4;
					}
				}
			}
			else
			{
				return g.MeasureString(m_name,Font).Height + TopPadding + BottomPadding + 4;
			}
		}
	}
}
