using System;
using System.Linq;

namespace Evdavik.Aggr
{
	/// <summary>
	/// Day count conventions of interest calculation: "Act/Act", "Act/360", "Act/365", "30/360";
	/// YearShare gives the share of a year a period counts for.
	/// </summary>
	public class Kalender
	{
		public const string Default = "Act/Act";
		public static readonly string[] Names = { "Act/Act", "Act/360", "Act/365", "30/360" };

		public static bool IsValid(string name) => name != null && Names.Contains(name);

		/// <summary>The convention of the name; an unknown name throws.</summary>
		public static Kalender Predefined(string name)
		{
			if (!IsValid(name)) throw new ArgumentException("Kalender " + name + " unbekannt");
			return new Kalender(name);
		}

		private Kalender(string name) { Name = name; }

		public string Name { get; }

		/// <summary>Years from the first day up to (not including) ende.</summary>
		public double YearShare(DateTime anfang, DateTime ende)
		{
			switch (Name)
			{
				case "Act/360": return (ende - anfang).TotalDays / 360.0;
				case "Act/365": return (ende - anfang).TotalDays / 365.0;
				case "30/360":
					{
						int d1 = Math.Min(anfang.Day, 30), d2 = ende.Day;
						if (d2 == 31 && d1 == 30) d2 = 30;
						return ((ende.Year - anfang.Year) * 360 + (ende.Month - anfang.Month) * 30 + (d2 - d1)) / 360.0;
					}
				default:
					{
						// actual days of each calendar year divided by the length of that year
						double share = 0;
						for (var d = anfang; d < ende; )
						{
							var next = new DateTime(d.Year + 1, 1, 1);
							if (next > ende) next = ende;
							share += (next - d).TotalDays / (DateTime.IsLeapYear(d.Year) ? 366.0 : 365.0);
							d = next;
						}
						return share;
					}
			}
		}

		/// <summary>Share of a year of the period of the given months that begins at anfang.</summary>
		public double YearShare(DateTime anfang, int months) => YearShare(anfang, anfang.AddMonths(months));
	}
}
