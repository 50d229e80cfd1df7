using System;
using Evdavik.Aggr;

namespace norlebex.Divers
{
	/// <summary>
	/// A period of time under a day count convention: from anfang (first day) to ende (last day,
	/// inclusive), its length in years as the convention counts it.
	/// </summary>
	public class KalenderInterval
	{
		public KalenderInterval(string kalender, DateTime anfang, DateTime ende)
		{
			this.kalender = Kalender.IsValid(kalender) ? kalender : Kalender.Default;
			this.anfang = anfang;
			this.ende = ende;
		}

		/// <summary>The interval that begins at anfang and lasts the given years, months and days.</summary>
		public KalenderInterval(string kalender, DateTime anfang, int years, int months, int days)
			: this(kalender, anfang, anfang.AddYears(years).AddMonths(months).AddDays(days - 1)) { }

		public string kalender { get; }
		public DateTime anfang { get; }
		public DateTime ende { get; }

		public double LengthInYears => Kalender.Predefined(kalender).YearShare(anfang, ende.AddDays(1));

		public override string ToString() => string.Format("{0:d} - {1:d} ({2})", anfang, ende, kalender);
	}
}
