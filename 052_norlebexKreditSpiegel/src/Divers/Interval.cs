using System;

namespace norlebex.Divers
{
	/// <summary>
	/// A period of days from anfang to ende (both inclusive). Built with inclusive=false the given end
	/// is the first day after the period (as DaySpan.Increase returns it).
	/// </summary>
	public class Interval
	{
		public Interval(DateTime anfang, DateTime ende, bool inclusive)
		{
			this.anfang = anfang;
			this.ende = inclusive ? ende : ende.AddDays(-1);
		}

		/// <summary>The period that begins at anfang and lasts the given years, months and days.</summary>
		public Interval(DateTime anfang, int years, int months, int days, bool inclusive)
			: this(anfang, anfang.AddYears(years).AddMonths(months).AddDays(days), inclusive) { }

		public DateTime anfang { get; private set; }
		public DateTime ende { get; private set; }

		public bool IsEmpty => ende < anfang;

		public Interval Clone() => new Interval(anfang, ende, true);

		/// <summary>Moves the period by whole years (001 FormNormalLeasing).</summary>
		public void AddYears(int years) { anfang = anfang.AddYears(years); ende = ende.AddYears(years); }

		public bool Contains(DateTime at) => at >= anfang && at <= ende;

		public bool OverlapsWith(Interval other) => !other.IsEmpty && !IsEmpty && other.anfang <= ende && other.ende >= anfang;

		/// <summary>The time from the first day to the end of the last day.</summary>
		public TimeSpan Length => IsEmpty ? TimeSpan.Zero : ende.AddDays(1) - anfang;

		/// <summary>Whole months from anfang to the day after ende.</summary>
		public int TotalMonths
		{
			get
			{
				if (IsEmpty) return 0;
				DateTime e = ende.AddDays(1);
				int m = (e.Year - anfang.Year) * 12 + e.Month - anfang.Month;
				return e.Day < anfang.Day ? m - 1 : m;
			}
		}

		/// <summary>The common days of both periods (empty when they do not meet).</summary>
		public Interval Intersect(Interval other)
		{
			DateTime a = anfang > other.anfang ? anfang : other.anfang;
			DateTime e = ende < other.ende ? ende : other.ende;
			return new Interval(a, e, true);
		}

		/// <summary>Length in years (actual/365.25), 0 when empty.</summary>
		public double LengthInYears => IsEmpty ? 0 : ((ende - anfang).TotalDays + 1) / 365.25;

		public static explicit operator Interval(KalenderInterval k) => new Interval(k.anfang, k.ende, true);

		public override string ToString() => string.Format("{0:d} - {1:d}", anfang, ende);
	}

	public static class KalenderIntervalExtension
	{
		public static bool Contains(this KalenderInterval k, DateTime at) => at >= k.anfang && at <= k.ende;
	}
}
