/*
 * Enumerations and a small interval interface for the real-estate model: reference scales for
 * rents and costs, recurrence patterns and rent adaptation periods.
 */
using Evdavik.Basics;
using norlebex.uprofil.data;
using Evdavik.Destiny;

namespace norlebex.Immo
{
	public enum ReferenceScale { 
		unknown =0,
		QMMonth=1, QMYear=2,
		UnitMonth=3, UnitYear=4,
		BaseRent=5, TotalRent=6
	}
	/// <summary>
	/// Quadratmeter and WohnRaum are aliases with the value of QM, so they compare equal to it.
	/// </summary>
	public enum RentScale { QM=0, Unit=1, Quadratmeter=QM, WohnRaum=QM }

	public enum Recurrence { unknown = 0, UniqueAtStart, UniqueAtEnd, Bankrott, monthly, quarterly, yearly }

	public enum BuildingReferenceScale { unknown = 0, QMMonth = 1, QMYear = 2, UnitMonth = 3, UnitYear = 4, BuildingMonth = 5, BuildingYear = 6, BaseRent = 7, TotalRent = 8 }

	public enum BuildingRecurrence { unknown = 0, monthly, quarterly, yearly }

	/// <summary>
	/// Each value is the period in months, so Quarterly is 3 and TwoYears is 24.
	/// </summary>
	public enum RentAdaption { Never = 0, Monthly = 1, BiMonthly = 2, Quarterly = 3, HalfYear = 6, Year = 12, TwoYears = 24, ThreeYears = 36, ForYears = 48, FiveYears = 60 }

	public interface IInterval 
	{
		int start { get; }
		int len { get; }
	}
}
