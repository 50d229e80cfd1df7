/*
 * Lays out a base element with a superscript, a subscript or both, placing the scripts beside it
 * on one side chosen by Mode. Layout lays out the base first, shrinks each script's font through
 * the Scaler, lays the script out, then computes vertical offsets from the center of this
 * element's own font and moves all children. The base is pushed down when a superscript is taller
 * than the space above that center, and the element's size covers every part. GetAlignment reports
 * the base's own baseline shifted by the base's offset, so the whole group lines up on it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{



	/// <summary>
	/// A Base element with additional superscript and/or subscript
	/// </summary>
	[System.Diagnostics.DebuggerDisplay("Base:{Main}, ^{Upper}, v{Lower}")]
	public class BaseOffsetElement : FlowElement

	{

		public PrefixMode Mode
		{
			get { return m_mode; }
			set { m_mode = value; }
		}
		private IFontScaler m_scaler = null;
		public IFontScaler Scaler
		{
			get { return m_scaler; }
			set { m_scaler = value; }
		}
		private PrefixMode m_mode = PrefixMode.Leading;
		private IFlowElement m_main = null;
		private float m_baselineoffset = 0;

		public IFlowElement Main
		{
			get { return m_main; }
			set
			{
				m_main = value;
			}
		}

		private IFlowElement m_lower = null;

		public IFlowElement Lower
		{
			get { return m_lower; }
			set
			{
				m_lower = value;
			}
		}
		private IFlowElement m_upper = null;

		public IFlowElement Upper
		{
			get { return m_upper; }
			set
			{
				m_upper = value;
			}
		}
		/// <summary>
		/// Lists the base first, then the subscript and the superscript, leaving out absent
		/// scripts.
		/// </summary>
		public override IEnumerable<IFlowElement> ChildElements()
		{
			List<IFlowElement> e = new List<IFlowElement>();
			e.Add(m_main);
			if (m_lower != null)
				e.Add(m_lower);
			if (m_upper != null)
				e.Add(m_upper);

			return e;
		}

		/// <summary>
		/// sets the font of a small element
		/// </summary>
		protected static void PrepareFont(IFlowElement small, FontScalerFunc func, Graphics g)
		{
			// Only a script with no font size of its own is shrunk; the Font setter stores a size
			// locally, so a later Layout leaves the already scaled font alone.
			if (small.Format.GetProperty(CellProp.FontSize, false) == null)
				small.Format.Font = func(small.Format.Font);//scale down; do not inherit parent size corrections

		}


		/// <summary>
		/// Calculates the size of the element
		/// </summary>
		/// <param name="l"></param>
		override public void Layout(FlowLayout l)
		{
			// A base and at least one script are required; Scaler is also read for every script
			// present, so it must be set too.
			if (m_main == null)
				throw new InvalidOperationException();
			if ((m_upper == null) && (m_lower == null))
				throw new InvalidOperationException();

			// The base must be laid out first because the subscript position and all MoveTo calls
			// below read its Size.
			m_main.Layout(l);//DON'T CHANGE ORDER HERE!

			FontMetrics mainfont = new FontMetrics(Format.Font);
			mainfont.Update(l.g);
			float lowerheight = 0;
			float upperheight = 0;
			m_baselineoffset = 0;
			float scriptwidth = 0;
			float currentheight = 0;
			if (m_upper != null)
			{
				PrepareFont(m_upper, Scaler.SuperScript, l.g);
				m_upper.Layout(l);
				// Example: center 8 and superscript height 11 give -3, so the base moves down by 3
				// and the superscript top stays at 0.
				upperheight = mainfont.Center - m_upper.Size.Height; //topspace
				if (upperheight < 0)
				{
					m_baselineoffset -= upperheight;
					upperheight = 0;
				}
				scriptwidth = Math.Max(scriptwidth, m_upper.Size.Width);
				currentheight = Math.Max(currentheight, upperheight + m_upper.Size.Height);
			}
			if (m_lower != null)
			{
				PrepareFont(m_lower, Scaler.SubScript, l.g);
				m_lower.Layout(l);
				// The subscript top sits below the shifted base's center; e.g. base height 16,
				// offset 3 and center 8 give 11.
				lowerheight = m_main.Size.Height + m_baselineoffset - mainfont.Center;
				scriptwidth = Math.Max(scriptwidth, m_lower.Size.Width);
				currentheight = Math.Max(currentheight, lowerheight + m_lower.Size.Height) ;
			}



			// Leading puts the scripts right of the base; otherwise they stand at the left and the
			// base moves right by the widest script.
			if (Mode == PrefixMode.Leading)
			{
				m_main.MoveTo(new PointF(Left, Top + m_baselineoffset));
				if (m_upper != null) m_upper.MoveTo(new PointF(Left + m_main.Size.Width, Top + upperheight));
				if (m_lower != null) m_lower.MoveTo(new PointF(Left + m_main.Size.Width, Top + lowerheight));
			}
			else
			{
				m_main.MoveTo(new PointF(Left + scriptwidth, Top + m_baselineoffset));
				if (m_upper != null) m_upper.MoveTo(new PointF(Left, Top + upperheight));
				if (m_lower != null) m_lower.MoveTo(new PointF(Left, Top + lowerheight));
			}

			// Width is the base plus the widest script; height covers the shifted base and the
			// lowest script bottom.
			m_size = new SizeF(m_main.Size.Width + scriptwidth, Math.Max(m_main.Size.Height + m_baselineoffset, currentheight));


		}


		override public void GetAlignment(AlignArg align)
		{
			switch (align.Origin)
			{
				case LineAlignment.Top: align.Y = 0; break;
				case LineAlignment.Bottom: align.Y = Size.Height; break;
				case LineAlignment.Center: align.Y = Size.Height / 2; break;
				// Takes the base's own baseline and adds how far the base's top lies below this
				// element's top.
				case LineAlignment.Base:
					Main.GetAlignment(align);
					align.Y += SFlowElement.Top(Main) - SFlowElement.Top(this);
					break;
				case LineAlignment.Auto:
				default: align.Y = float.NaN; break;
			}
		}
		override public LineAlignment PreferedAlignment
		{
			get { return LineAlignment.Base; }
		}


	}
}
