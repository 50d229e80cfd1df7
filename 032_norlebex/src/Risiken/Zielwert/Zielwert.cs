/*
 * Holds the period data and the result containers for the Zielwert search. ImpactPeriod pairs a
 * working year with its untouched original so that every evaluation can restore it. The
 * RatingImpact subclasses choose which periods are processed. ResultOneÄnderungspositionOnePeriod
 * stores the points of one period and finds them by position name and Zielwert, and
 * ResultOneÄnderungspositionAllPeriods gathers one such result per period.
 */
namespace norlebex.Risiken.Zielwert
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Windows.Forms;

	using Evdavik.Aggr;
	using Evdavik.Algebra;
	//using Evdavik.Datatypes;
	using Evdavik.Documents;
	//using Evdavik.Documents.Elements;
	//using Evdavik.FilterData;
	using Evdavik.Properties;

	using teldarel.data;

	using norlebex.Massnahmen;

	public class ImpactPeriod
	{
		public readonly PropertyProvider jahr;
		public readonly PropertyProvider original;
		public readonly int Period;
		public ImpactPeriod(int period, Jahresabschluss jahr, Jahresabschluss original)
		{
			Period = period;
			this.jahr = jahr ?? throw new ArgumentNullException();
			this.original = original ?? throw new ArgumentNullException();
			// The working year must be pinned to its previous year; otherwise construction fails
			// with NotSupportedException.
			if (!jahr.IsPrevPinned) throw new NotSupportedException("changable year is not pinned");
		}

		/// <summary>
		/// Copies the original back into jahr, undoing all changes made by the last evaluation.
		/// </summary>
		public void Reset() => ((ICopyFrom)jahr).CopyFrom(original);
	}

	public class RatingImpactFixedYear : RatingImpactMultiYear
	{
		public RatingImpactFixedYear(ZFactory zf, int FirstPeriod, ImpactPeriod[] periods, RatingImpact.FunctionFactory factory,
			Aenderungspositionen positionen = null)
			: base(zf, FirstPeriod, periods, factory, false, positionen)
		{
		}

		public override void ProcessAll()
		{
			((Dictionary<string, ResultOneÄnderungspositionAllPeriods>)m_results).Clear();
			// Positionen[i] is paired with m_impactfunctions[i] by index, and all are processed at
			// period index 0.
			for (int i = 0; i < m_impactfunctions.Length; i++)
				Process(0, aenderungspositionen.Positionen[i], m_impactfunctions[i]);
		}
	}

	public class RatingImpactSingleYear : RatingImpact
	{
		public RatingImpactSingleYear(ImpactPeriod period, ZFactory zf, int firstperiod,
			RatingImpact.FunctionFactory factory, Aenderungspositionen positionen = null)
			: base(zf, factory, firstperiod, 1, positionen)
		{
			// The single period is set once at construction.
			SetCurrentPeriod(period);
		}
	}

	[System.Diagnostics.DebuggerDisplay("ResultOneÄnderungspositionAllPeriods {Änderungsposition}")]
	public class ResultOneÄnderungspositionAllPeriods
	{
		public string Änderungsposition { get; }

		public ResultOneÄnderungspositionOnePeriod[] Periods { get; }

		public ResultOneÄnderungspositionAllPeriods(string name, int periods)
		{
			Änderungsposition = name;
			// The slots stay null until each period's result is assigned.
			Periods = new ResultOneÄnderungspositionOnePeriod[periods];
		}
	}

	public class ResultOneÄnderungspositionOnePeriod
	{
		protected readonly IEnumerable<KeyValuePair<ZLimitedPosition, ZPoint>> m_results;

		/// <summary>
		/// Gets the name of the änderungsposition.
		/// </summary>
		/// <value> The name of the änderungsposition.</value>
		public string AenderungsPosition { get; }

		/// <summary>
		/// Gets the original value of the änderungsposition.
		/// </summary>
		/// <value> The original value of the änderungsposition.</value>
		public double OrgValue { get; }


		public ResultOneÄnderungspositionOnePeriod(string xname, double orgvalue, 
			IEnumerable<KeyValuePair<ZLimitedPosition, ZPoint>> results)
		{
			AenderungsPosition = xname;
			// The sequence is stored as given, so a lazily built one would be enumerated again on
			// every lookup.
			m_results = results;
			OrgValue = orgvalue;
		}

		/// <summary>
		/// Matches the position name exactly and the Zielwert within 0.0001: target 1.50005 finds a
		/// stored 1.5. Returns null when nothing matches.
		/// </summary>
		public ZPoint this[string zielposition, double target]
		{
			get =>
				m_results
				.Where(x => ((x.Key.Position == zielposition) && (Math.Abs(target - x.Key.Zielwert) < 0.0001)))
				.Select(x => x.Value)
				.FirstOrDefault();
		}

		public ZPoint this[ZLimitedPosition pos] => this[pos.Position, pos.Zielwert];

		public IEnumerable<ZLimitedPosition> Keys => m_results.Select(x => x.Key);

		public IEnumerable<KeyValuePair<ZLimitedPosition, ZPoint>> Results => m_results;
	}
}
