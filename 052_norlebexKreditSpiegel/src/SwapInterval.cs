using System;

namespace norlebex.KreditSpiegel
{
	/// <summary>One interest period of a swap leg: its start, the plan years it starts and ends in, its length in years and the debt at its start.</summary>
	public class SwapInterval
	{
		public SwapInterval(DateTime anfang, int startyear, int endyear, double lengthInYears, double restschuldAnfangKreditwaehrung)
		{
			this.anfang = anfang; this.startyear = startyear; this.endyear = endyear;
			LengthInYears = lengthInYears; RestschuldAnfangKreditwaehrung = restschuldAnfangKreditwaehrung;
		}

		public DateTime anfang { get; }
		public int startyear { get; }
		public int endyear { get; }
		public double LengthInYears { get; }
		public double RestschuldAnfangKreditwaehrung { get; }
	}
}
