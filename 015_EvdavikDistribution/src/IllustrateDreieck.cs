/*
 * Describes a triangular distribution by three doubles: Min, mode (Mod) and Max. The class turns
 * them into a localized description, an HTML formula, validation messages and a mean. Each
 * property setter raises OnPropertyChanged only when the value really changes. On XML input, an
 * element named "Plan" is also accepted and stored as the mode.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

using teldarel.common;

using Evdavik;
using Evdavik.Central;
using Evdavik.Framework;

namespace Evdavik.Distribution
{
	[XmlType("Triangular")]
	public class IllustrateDreieck : Illustration
	{
		private double m_Max;
		private double m_Min;
		private double m_Mod;
		public override string Description(currency currency)
		{
			ILocalizeString il = Central.Instance.Get<ILocalizeString>(Sole.Translator);

			return string.Format("{0}, {1}={2}, {3}={4}, {5}={6}", il["Szenario.Dreieck"], il["Szenario.Dreieck.Min"], currency.format(Min), il["Szenario.Dreieck.Mod"], currency.format(Mod), il["Szenario.Dreieck.Max"], currency.format(Max));
		}
		public override string HtmlFormula()
		{
			return string.Format("<html><span style='font-family:symbol'>D</span>({0},{1},{2})</html>", m_Min, m_Mod, m_Max);
		}

		/// <summary>
		/// Collects every problem and joins the messages with CRLF, so an empty string means the
		/// values are valid. A NaN makes both order comparisons false, so a NaN value reports only
		/// its own message.
		/// </summary>
		public override string Validate()
		{
			List<string> list = new List<string>();

			if(double.IsNaN(m_Max))
				list.Add("Max=n.def.");
			if(double.IsNaN(m_Mod))
				list.Add("Plan=n.def.");
			if(double.IsNaN(m_Min))
				list.Add("Min=n.def.");

			if(Mod<Min)
				list.Add("Plan < Min");

			if(Max<Mod)
				list.Add("Max < Plan");

			return string.Join("\r\n", list.ToArray());
		}

		/// <summary>
		/// Arithmetic mean of the triangle. For example, Min 0, Mod 2 and Max 10 give 12 / 3 = 4.
		/// </summary>
		public override double Erwartungswert()
		{
			return (Min + Mod + Max) / 3.0;
		}
		public override bool IsEmpty()
		{
			// Empty only when all three values are exactly zero. NaN values do not count as empty.
			return ((Min == 0.0) && (Max == 0.0)) && (Mod == 0.0);
		}


		public double Max
		{
			get
			{
				return m_Max;
			}
			set
			{
				if(m_Max != value)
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
				if(m_Min != value)
				{
					m_Min = value;
					OnPropertyChanged("Min");
				}
			}
		}

		public double Mod
		{
			get
			{
				return m_Mod;
			}
			set
			{
				if(m_Mod != value)
				{
					m_Mod = value;
					OnPropertyChanged("Mod");
				}
			}
		}

		/// <summary>
		/// The getter always returns null, so written XML never carries a Plan value. On reading, a
		/// present value is passed to Mod and fires its change notification.
		/// </summary>
		[XmlElement("Plan")]
		public double? __Plan__
		{
			get
			{
				return null;
			}
			set
			{
				if(value.HasValue)
					Mod=value.Value;
			}
		}
	}
}
