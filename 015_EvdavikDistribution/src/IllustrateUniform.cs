/*
 * Describes a uniform distribution in one of three modes. In interval mode it spans explicit Min
 * and Max. Otherwise it is centred on hoehe, with a half-width of AbsStdAbw when absolute is true
 * or hoehe × RelStdAbw when it is false. CMitte, CWidth, CMin and CMax turn whichever mode is
 * active into a centre and bounds, which the formula, the mean and IsEmpty then share. The setters
 * notify only when the value changes.
 */
using System.Windows.Forms;
using System.Xml.Serialization;

using teldarel.common;

using Evdavik;
using Evdavik.Basics;
using Evdavik.Central;
using Evdavik.Framework;
using Evdavik.Destiny;
using System.ComponentModel;

namespace Evdavik.Distribution
{
	[XmlType("Uniform")]
	public class IllustrateUniform : Illustration
	{
		private bool m_absolute;
		private double m_AbsStdAbw;
		private double m_hoehe;
		private bool m_interval;
		private double m_Max;
		private double m_Min;
		private double m_RelStdAbw;
		/// <summary>
		/// Centre of the range: the midpoint of Min and Max in interval mode, otherwise hoehe. For
		/// example, Min 2 and Max 6 give 4.
		/// </summary>
		public double CMitte()
		{
			if (interval)
			{
				return (Min + ((Max - Min) / 2.0));
			}
			return hoehe;
		}

		public double CMax()
		{
			if (interval)
			{
				return Max;
			}
			// Outside interval mode the bounds are built around the centre. CMin mirrors this with
			// a minus sign.
			return (CMitte() + (CWidth() / 2.0));
		}

		public double CMin()
		{
			if (interval)
			{
				return Min;
			}
			return (CMitte() - (CWidth() / 2.0));
		}

		/// <summary>
		/// Full width of the range. In relative mode the width scales with the centre: hoehe 100
		/// and RelStdAbw 0.1 give 100 × 0.1 × 2 = 20, so CMin is 90 and CMax is 110. A negative
		/// centre gives a negative width.
		/// </summary>
		public double CWidth()
		{
			if (interval)
			{
				return (Max - Min);
			}
			if (absolute)
			{
				return (AbsStdAbw * 2.0);
			}
			return ((CMitte() * RelStdAbw) * 2.0);
		}

		public override string Description(currency currency)
		{
			if (interval)
			{
				return string.Format("{2} Intervall {0}-{1}", currency.format(Min), currency.format(Max), Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.EqualCustom"]);
			}
			if (absolute)
			{
				return string.Format("{2} {0} ± {1}", currency.format(hoehe), currency.format(AbsStdAbw), Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.EqualCustom"]);
			}
			return string.Format("{2} {0} ± {1:0.#%}", currency.format(hoehe), RelStdAbw, Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.EqualCustom"]);
		}
		public override string HtmlFormula()
		{
			return string.Format("[{0};{1}]", CMin(), CMax());
		}

		public override double Erwartungswert()
		{
			return CMitte();
		}
		public override bool IsEmpty()
		{
			// Empty when both computed bounds are exactly zero, in whichever mode is active.
			return ((CMin() == 0.0) & (CMax() == 0.0));
		}

		public bool absolute
		{
			get
			{
				return m_absolute;
			}
			set
			{
				if (m_absolute != value)
				{
					m_absolute = value;
					OnPropertyChanged("absolute");
				}
			}
		}
		public double AbsStdAbw
		{
			get
			{
				return m_AbsStdAbw;
			}
			set
			{
				if (m_AbsStdAbw != value)
				{
					m_AbsStdAbw = value;
					OnPropertyChanged("AbsStdAbw");
				}
			}
		}


		public double hoehe
		{
			get
			{
				return m_hoehe;
			}
			set
			{
				if (value != m_hoehe)
				{
					m_hoehe = value;
					OnPropertyChanged("hoehe");
				}
			}
		}

		public bool interval
		{
			get
			{
				return m_interval;
			}
			set
			{
				if (interval != value)
				{
					m_interval = value;
					OnPropertyChanged("interval");
				}
			}
		}

		public double Max
		{
			get
			{
				return m_Max;
			}
			set
			{
				if (m_Max != value)
				{
					m_Max = value;
					OnPropertyChanged("Max");
				}
			}
		}

		public double Min
		{
			get
			{
				return m_Min;
			}
			set
			{
				if (m_Min != value)
				{
					m_Min = value;
					OnPropertyChanged("Min");
				}
			}
		}

		public double RelStdAbw
		{
			get
			{
				return m_RelStdAbw;
			}
			set
			{
				if (m_RelStdAbw != value)
				{
					m_RelStdAbw = value;
					OnPropertyChanged("RelStdAbw");
				}
			}
		}
	}
}
