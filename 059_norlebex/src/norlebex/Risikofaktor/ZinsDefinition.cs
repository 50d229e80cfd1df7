using System;
using System.ComponentModel;
using System.Xml.Serialization;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
	/// <summary>
	/// An interest rate: a fixed part plus, unless Varzins is "FIX", Factor times a reference rate
	/// factor; with FixFromStart the reference rate stays at its value of the start year.
	/// </summary>
	public class ZinsDefinition : INotifyPropertyChanged
	{
		public const string FIX = "FIX";
		private double m_festzins;
		private string m_varzins = FIX;
		private double m_factor = 1.0;
		private bool m_fixfromstart;

		public event PropertyChangedEventHandler PropertyChanged;

		public ZinsDefinition() { }
		public ZinsDefinition(double festzins) { m_festzins = festzins; }

		public double Festzins { get => m_festzins; set { if (m_festzins != value) { m_festzins = value; OnChanged(nameof(Festzins)); } } }
		public string Varzins { get => m_varzins; set { if (m_varzins != value) { m_varzins = value; OnChanged(nameof(Varzins)); } } }
		public double Factor { get => m_factor; set { if (m_factor != value) { m_factor = value; OnChanged(nameof(Factor)); } } }
		public bool FixFromStart { get => m_fixfromstart; set { if (m_fixfromstart != value) { m_fixfromstart = value; OnChanged(nameof(FixFromStart)); } } }

		[XmlIgnore]
		public bool IsFix => string.IsNullOrEmpty(m_varzins) || m_varzins == FIX;

		/// <summary>The fixed part added to Factor times the reference rate (the credit mirror's name for Festzins).</summary>
		[XmlIgnore]
		public double marge => m_festzins;

		public bool IsFixZins() => IsFix;

		protected void OnChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));

		public ZinsDefinition Clone() => new ZinsDefinition() { m_festzins = m_festzins, m_varzins = m_varzins, m_factor = m_factor, m_fixfromstart = m_fixfromstart };

		/// <summary>The expected rate of the year (expected value of the reference rate).</summary>
		public double Erwartungswert(IFaktoreninventar fi, int year) => KreditZins.Create(m_festzins, m_varzins, m_factor, m_fixfromstart, 0, fi)[year];

		public override bool Equals(object obj) => obj is ZinsDefinition z && z.m_festzins == m_festzins && z.m_varzins == m_varzins && z.m_factor == m_factor && z.m_fixfromstart == m_fixfromstart;
		public override int GetHashCode() => m_festzins.GetHashCode() ^ (m_varzins ?? string.Empty).GetHashCode();
		public override string ToString() => IsFix ? m_festzins.ToString("0.###%") : string.Format("{0} * {1} + {2:0.###%}", m_factor, m_varzins, m_festzins);
	}

	/// <summary>The rate of a credit over the years, as a risk factor.</summary>
	public class KreditZins : IRisikofaktor
	{
		private readonly double m_festzins, m_factor;
		private readonly IRisikofaktor m_ref;
		private readonly bool m_fix;
		private readonly int m_startyear;

		private KreditZins(double festzins, IRisikofaktor referenz, double factor, bool fixFromStart, int startyear)
		{
			m_festzins = festzins; m_ref = referenz; m_factor = factor; m_fix = fixFromStart; m_startyear = startyear;
		}

		public static IRisikofaktor Create(double festzins, string varzins, double factor, bool fixFromStart, int startyear, IFaktoreninventar fi)
		{
			if (string.IsNullOrEmpty(varzins) || varzins == ZinsDefinition.FIX) return new ConstFaktor(festzins);
			if (!fi.ContainsKey(varzins)) throw new InvalidOperationException("Referenzzins " + varzins + " ist kein Risikofaktor");
			return new KreditZins(festzins, fi[varzins], factor, fixFromStart, startyear);
		}

		public double this[int year] => m_festzins + m_factor * m_ref[m_fix ? Math.Max(0, m_startyear) : year];

		public double GrowthRate(int year) => this[year] / this[year - 1];
	}
}
