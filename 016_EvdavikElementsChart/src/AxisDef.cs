/*
 * Holds the shared settings of a chart axis (value range, tick and grid spacing, display flags,
 * number format and title) and reports every change through the AxisChanged event. Each property
 * setter, and each font or text change of the attached title, raises AxisChanged, so a listener
 * can redo the layout after any edit. ComputeSteps picks a round step width and step count for a
 * range, and may give a number format more digits. TickLabels keeps tick positions with their
 * texts. AxisDefConverter turns an axis into an InstanceDescriptor for the full constructor so
 * that designer code can rebuild it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Reflection;
using Evdavik.Formatting;

namespace Evdavik.Elements.Chart
{
	[TypeConverterAttribute(typeof(AxisDefConverter))]
	public abstract class AxisDef : ChartArea
	{
		/// <summary>
		/// Bit flags packed into m_flags; each bool property below reads or sets exactly one of
		/// these bits.
		/// </summary>
		private enum flags
		{
			witharrow = 0x01,
			fixedscale = 0x02,
			blockscale = 0x04,
			grid = 0x08,
			majortick = 0x10,
			minortick = 0x20,
			includezero = 0x40
		}

		public delegate void AxisChangedEventHandler(object sender);

		flags m_flags;
		INumberFormat<double> m_numberformat;
		float m_minvalue;
		float m_maxvalue;
		float m_majortick;
		float m_minortick;
		float m_gridtick;
		/// <summary>
		/// Stored crossing value; the axiscross getter only returns it while it lies inside
		/// minvalue..maxvalue.
		/// </summary>
		protected float m_axiscross;

		/// <summary>
		/// Offset of the axis line inside the axis area; the subclasses' Draw methods place the
		/// line, ticks and labels relative to it.
		/// </summary>
		protected float m_axisposition;

		public event AxisDef.AxisChangedEventHandler AxisChanged;

		public TickLabels ticklabels { get; }

		protected TitelDef m_titel;
		/// <summary>
		/// Parameter order matches the type array in AxisDefConverter. The setters used here raise
		/// AxisChanged, but no handler can be attached yet, so nothing fires. Unlike the
		/// parameterless constructor, this one leaves topgap and the crossing at 0 and subscribes
		/// to the title directly instead of going through Titel.
		/// </summary>
		public AxisDef(float minvalue, float maxvalue, float majortick, float minortick, float gridtick,
			bool witharrow, bool fixedscale, bool blockscale, bool ShowGrid, bool showmajortick, bool showminortick,
			bool includezero, INumberFormat<double> numberformat, TitelDef titel)
		{
			ticklabels = new TickLabels();
			tickfont = new Font("Arial", 8f, FontStyle.Regular);
			m_minvalue = minvalue;
			m_maxvalue = maxvalue;
			m_majortick = majortick;
			m_minortick = minortick;
			m_gridtick = gridtick;
			this.witharrow = witharrow;
			this.fixedscale = fixedscale;
			this.ShowGrid = ShowGrid;
			this.ShowMajorTick = showmajortick;
			this.ShowMinorTick = showminortick;
			this.blockscale = blockscale;
			this.includezero = includezero;
			m_numberformat = numberformat;
			m_titel = titel;
			if (m_titel != null)
			{
				m_titel.FontChanged += new TitelDef.FontChangedEventHandler(OnTitleChanged);
				m_titel.TextChanged += new TitelDef.TextChangedEventHandler(OnTitleChanged);
			}
		}
		/// <summary>
		/// Titel is set through the property so the new title's font and text events are forwarded
		/// as AxisChanged.
		/// </summary>
		public AxisDef()
		{
			ticklabels = new TickLabels();
			Titel = new TitelDef();
			tickfont = new Font("Arial", 8f, FontStyle.Regular);
			numberformat = teldarel.common.currency.N2;
			witharrow = true;
			m_axiscross = 0f;
			topgap = 20;
			ShowMajorTick = true;
			ShowMinorTick = true;
		}

		public float axiscross
		{
			get
			{
				// Falls back to minvalue when the stored crossing is out of range; for example,
				// range 0..10 with crossing -5 yields 0.
				if (m_axiscross >= minvalue & m_axiscross <= maxvalue)
				{
					return m_axiscross;
				}
				else
				{
					return minvalue;
				}
			}
			set
			{
				m_axiscross = value;
			}
		}

		public float axisposition
		{
			get
			{
				return m_axisposition;
			}
			set
			{
				// A NaN position is ignored, so the previous position stays in effect.
				if (!float.IsNaN(value))
				{
					m_axisposition = value;
				}
			}
		}

		public bool blockscale
		{
			get
			{
				return (m_flags & flags.blockscale) != 0;
			}
			set
			{
				if (value)
				{
					m_flags |= flags.blockscale;
				}
				else
				{
					m_flags &= ~flags.blockscale;
				}
				// The event is raised even when the bit already had this value; the same holds for
				// every setter in this class.
				AxisChanged?.Invoke(this);
			}
		}

		public bool fixedscale
		{
			get
			{
				return (m_flags & flags.fixedscale) != 0;
			}
			set
			{
				if (value)
				{
					m_flags |= flags.fixedscale;
				}
				else
				{
					m_flags &= ~flags.fixedscale;
				}
				AxisChanged?.Invoke(this);
			}
		}

		public float gridtick
		{
			get
			{
				return m_gridtick;
			}
			set
			{
				m_gridtick = value;
				AxisChanged?.Invoke(this);
			}
		}

		public bool includezero
		{
			get
			{
				return (m_flags & flags.includezero) != 0;
			}
			set
			{
				if (value)
				{
					m_flags |= flags.includezero;
				}
				else
				{
					m_flags &= ~flags.includezero;
				}
				AxisChanged?.Invoke(this);
			}
		}

		public float majortick
		{
			get
			{
				return m_majortick;
			}
			set
			{
				m_majortick = value;
				AxisChanged?.Invoke(this);
			}
		}

		public float maxvalue
		{
			get
			{
				return m_maxvalue;
			}
			set
			{
				m_maxvalue = value;
				AxisChanged?.Invoke(this);
			}
		}

		public float minortick
		{
			get
			{
				return m_minortick;
			}
			set
			{
				m_minortick = value;
				AxisChanged?.Invoke(this);
			}
		}
		public float minvalue
		{
			get
			{
				return m_minvalue;
			}
			set
			{
				m_minvalue = value;
				AxisChanged?.Invoke(this);
			}
		}

		public INumberFormat<double> numberformat
		{
			get
			{
				return m_numberformat;
			}
			set
			{
				m_numberformat = value;
				AxisChanged?.Invoke(this);
			}
		}

		public bool ShowGrid
		{
			get
			{
				return (m_flags & flags.grid) != 0;
			}
			set
			{
				if (value)
				{
					m_flags |= flags.grid;
				}
				else
				{
					m_flags &= ~flags.grid;
				}
				AxisChanged?.Invoke(this);
			}
		}

		public bool ShowMajorTick
		{
			get
			{
				return (m_flags & flags.majortick) != 0;
			}
			set
			{
				if (value)
				{
					m_flags |= flags.majortick;
				}
				else
				{
					m_flags &= ~flags.majortick;
				}
				AxisChanged?.Invoke(this);
			}
		}
		public bool ShowMinorTick
		{
			get
			{
				return (m_flags & flags.minortick) != 0;
			}
			set
			{
				if (value)
				{
					m_flags |= flags.minortick;
				}
				else
				{
					m_flags &= ~flags.minortick;
				}
				AxisChanged?.Invoke(this);
			}
		}

		public TitelDef Titel
		{
			get
			{
				return m_titel;
			}
			set
			{
				// The old title is unhooked first so that its later changes no longer raise this
				// axis's AxisChanged. Removal works because delegates for the same method and
				// target compare equal.
				if (m_titel != null)
				{
					m_titel.FontChanged -= new TitelDef.FontChangedEventHandler(OnTitleChanged);
					m_titel.TextChanged -= new TitelDef.TextChangedEventHandler(OnTitleChanged);
				}
				m_titel = value;
				if (m_titel != null)
				{
					m_titel.FontChanged += new TitelDef.FontChangedEventHandler(OnTitleChanged);
					m_titel.TextChanged += new TitelDef.TextChangedEventHandler(OnTitleChanged);
				}
				AxisChanged?.Invoke(this);
			}
		}

		public bool witharrow
		{
			get
			{
				return (m_flags & flags.witharrow) != 0;
			}
			set
			{
				if (value)
				{
					m_flags |= flags.witharrow;
				}
				else
				{
					m_flags &= ~flags.witharrow;
				}
				AxisChanged?.Invoke(this);
			}
		}

		/// <summary>
		/// Same calculation as the full overload, but with no number format to adjust.
		/// </summary>
		static public void ComputeSteps(double mn, double mx, out double stepwidth, out int steps)
		{
			INumberFormat<double> dummy = null;
			ComputeSteps(mn, mx, out stepwidth, out steps, ref dummy);
		}

		/// <summary>
		/// Starts from the largest power of ten not above the larger absolute bound and counts the
		/// steps needed to cover mn..mx. It then divides the width by 5 if that gives 2 or fewer
		/// steps, or doubles it if that gives 10 or more. Example: -95..95 gives width 10 and 20
		/// steps, so the width becomes 20 with ceil(4.75)-floor(-4.75)=10 steps. For 0..12, width
		/// 10 gives 2 steps, so the width becomes 2 with 6 steps.
		/// </summary>
		static public void ComputeSteps(double mn, double mx, out double stepwidth, out int steps, ref INumberFormat<double> numberformat)
		{
			stepwidth = Math.Pow(10, Math.Floor(Math.Log10(Math.Max(Math.Abs(mx), Math.Abs(mn)))));
			// With mn = mx = 0, Log10 yields -infinity and stepwidth becomes 0, so there are no
			// steps; the catch keeps steps at 0 if the cast throws.
			if (stepwidth == 0)
			{
				steps = 0;
				if (numberformat == null) numberformat = teldarel.common.currency.N;
				return;
			}
			try
			{
				// Ceiling of the top and floor of the bottom make the count cover partial steps at
				// both ends.
				steps = (int)Math.Round(Math.Ceiling(mx / stepwidth) - Math.Floor(mn / stepwidth));
			}
			catch (Exception)
			{
				steps = 0;
			}
			// Only one adjustment is made, so the final count can still land outside 3..9; the
			// -95..95 case ends at 10.
			if (steps <= 2)
			{
				stepwidth = stepwidth / 5;
				steps = (int)Math.Round(Math.Ceiling(mx / stepwidth) - Math.Floor(mn / stepwidth));
			}
			else if (steps >= 10)
			{
				stepwidth = stepwidth * 2;
				steps = (int)Math.Round(Math.Ceiling(mx / stepwidth) - Math.Floor(mn / stepwidth));
			}
			// A null format is replaced by teldarel.common.currency.N, so callers of this overload
			// always get a format back.
			if (numberformat == null) numberformat = teldarel.common.currency.N;
			// For steps below 1, the digits needed are -log10 of the step rounded up: 0.2 needs 1,
			// 0.05 needs 2. A negative format exponent is added to that count. Digits are only set
			// when the format has none and the count is positive.
			if (stepwidth < 1)
			{
				if (numberformat is teldarel.common.currency cf)
				{
					int dig = (int)Math.Ceiling(-Math.Log10(stepwidth));
					if (cf.exponent < 0)
						dig += cf.exponent;
					if (dig > 0 && cf.digits == 0)
					{
						cf = cf.Clone();
						cf.digits = dig;
						numberformat = cf;
					}
				}
			}
		}
		/// <summary>
		/// Without an arrow this returns the shared black pen. Otherwise it creates a new black pen
		/// with a filled arrow cap at the end point, so the arrow appears where the line is drawn
		/// to.
		/// </summary>
		public Pen LinePen()
		{
			if (!witharrow) return Pens.Black;

			return new Pen(Color.Black)
			{
				CustomEndCap = new AdjustableArrowCap(AxisDef.ArrowLength, AxisDef.ArrowHeight, AxisDef.ArrowFill),
			};
		}

		protected const int majortickwidth = 6;
		/// <summary>
		/// Space kept free at the far end of the axis; the subclasses' ScaleValue methods map
		/// maxvalue to this distance short of the end.
		/// </summary>
		public int topgap;

		protected const int ArrowLength = 6;
		protected const int ArrowHeight = 6;
		protected const bool ArrowFill = true;

		public Font tickfont;

		/// <summary>
		/// Measures the axis for the given length and sets its size; the X axis later draws its
		/// labels using the label height this pass stores.
		/// </summary>
		public abstract void render(Graphics g, float forcedwidth);

		/// <summary>
		/// Forwards title font and text changes as an AxisChanged event of this axis.
		/// </summary>
		public void OnTitleChanged(object sender)
		{
			AxisChanged?.Invoke(this);
		}
	}

	/// <summary>
	/// Maps tick positions to label texts; enumeration follows Dictionary order, not the order of
	/// the values.
	/// </summary>
	public class TickLabels : IEnumerable<KeyValuePair<double, string>>
	{
		public void Clear() => ticks.Clear();

		/// <summary>
		/// NaN and infinite positions are refused; a position that is already present makes
		/// Dictionary.Add throw ArgumentException.
		/// </summary>
		public void Add(double x, string label)
		{
			if (double.IsNaN(x)) throw new ArgumentException("tickvalue is NaN", "x");
			if (double.IsInfinity(x)) throw new ArgumentException("tickvalue is Infinity", nameof(x));
			ticks.Add(x, label);
		}

		readonly Dictionary<double, string> ticks = new Dictionary<double, string>();

		#region IEnumerable Members

		public IEnumerator<KeyValuePair<double, string>> GetEnumerator() => ticks.GetEnumerator();
		IEnumerator IEnumerable.GetEnumerator() => ticks.GetEnumerator();

		#endregion

		public int Count => ticks.Count;

		/// <summary>The label at a tick position; setting one adds or replaces it (025 relabels its ticks).</summary>
		public string this[double x]
		{
			// A position with no label reads as null.
			get => ticks.TryGetValue(x, out string l) ? l : null;
			set { if (ticks.ContainsKey(x)) ticks[x] = value; else Add(x, value); }
		}
	}

	class AxisDefConverter : ExpandableObjectConverter
	{
		/// <summary>
		/// Accepting string and InstanceDescriptor lets the designer show the title text and write
		/// constructor code for the axis.
		/// </summary>
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destType)
		{
			if (destType == typeof(string) || destType == typeof(InstanceDescriptor))
				return true;
			return base.CanConvertTo(context, destType);
		}

		/// <summary>
		/// Parameter types of the 14-argument constructor, in order; they must match the argument
		/// array built in ConvertTo.
		/// </summary>
		private static readonly Type[] constructor = new Type[] { typeof(System.Single), typeof(System.Single),
				typeof(System.Single), typeof(System.Single), typeof(System.Single),
				typeof(System.Boolean), typeof(System.Boolean), typeof(System.Boolean), typeof(System.Boolean),
				typeof(System.Boolean), typeof(System.Boolean), typeof(System.Boolean),
				typeof(INumberFormat<double>), typeof(TitelDef) };

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType)
		{
			AxisDef axisdef = value as AxisDef;
			if (axisdef != null)
			{
				// The constructor is looked up on the runtime type, so each serialized subclass
				// needs a public constructor with exactly these parameter types.
				if (destType == typeof(InstanceDescriptor))
					return new InstanceDescriptor(
						value.GetType().GetConstructor(constructor),
						new object[] { axisdef.minvalue, axisdef.maxvalue, axisdef.majortick, axisdef.minortick, axisdef.gridtick,
								axisdef.witharrow, axisdef.fixedscale, axisdef.blockscale, axisdef.ShowGrid, axisdef.ShowMajorTick, axisdef.ShowMinorTick, axisdef.includezero,
								axisdef.numberformat, axisdef.Titel});
				if (destType == typeof(string))
					return axisdef.Titel.Text;
			}
			return base.ConvertTo(context, culture, value, destType);
		}
	}
}
