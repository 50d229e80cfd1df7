/*
 * Holds a triangular distribution whose Min, Mod and Max are Cabinet values rather than numbers.
 * The getters create an empty Cabinet on first access, and the setters notify on every assignment,
 * even a repeat. It has no closed-form mean (NaN), is never reported as empty, and its description
 * is an empty string.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;

using teldarel.common;

using Evdavik;
using Evdavik.Framework;

 namespace Evdavik.Distribution
{
	public class VerteilungMetaDreieck : Illustration
	{
		private Cabinet m_Max;
		private Cabinet m_Min;
		private Cabinet m_Mod;

		public VerteilungMetaDreieck()
		{

		}

		public override string Description(currency currency)
		{
			return string.Empty;
		}
		public override string HtmlFormula()
		{
			return string.Format("<html><span style='font-family:symbol'>D</span>({0},{1},{2})</html>", m_Min, m_Mod, m_Max);
		}

		public override string Validate()
		{
			List<string> list = new List<string>();

			// Validate reads the backing fields directly rather than the lazy getters. So it
			// reports a bound as missing only if it was never read and never set.
			if(null==m_Max)
				list.Add("Max=n.def.");
			if(null==m_Mod)
				list.Add("Mod=n.def.");
			if(null==m_Min)
				list.Add("Min=n.def.");

			return string.Join("\r\n", list.ToArray());
		}

		public override double Erwartungswert()
		{
			return double.NaN;
		}
		public override bool IsEmpty()
		{
			return false;
		}

		public Cabinet Max
		{
			get
			{
				// The first read replaces null with a new Cabinet, so the getter never returns
				// null.
				if(null==m_Max)
					m_Max = new Cabinet();

				return m_Max;
			}
			set
			{
				m_Max = value;
				OnPropertyChanged("Max");
			}
		}

		public Cabinet Min
		{
			get
			{
				if(null==m_Min)
					m_Min = new Cabinet();

				return m_Min;
			}
			set
			{
				m_Min = value;
				OnPropertyChanged("Min");
			}
		}

		public Cabinet Mod
		{
			get
			{
				if(null==m_Mod)
					m_Mod = new Cabinet();

				return m_Mod;
			}
			set
			{
				m_Mod = value;
				OnPropertyChanged("Mod");
			}
		}
	}
}
