/*
 * Supplies a Finanzrating for one simulated plan year and alternative, using conditional mean
 * values from the document's simulation findings in place of booked figures. The constructor fixes
 * the reference date from the first plan statement and stores the weights and the rating constant
 * set. Finanzkennzahlen reads one value per constant-set ratio, and Rating combines them through
 * Finanzen.Rating.
 */
using System;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Sim;
using teldarel.data;
using Evdavik.Aggr;
using Evdavik.Services;
using teldarel.MJPlanung;

namespace norlebex.uprofil
{
	public class MWFinanzrating : IFinanzrating
	{
		private readonly SafeWrap<Findings> m_sim;
		private readonly bool m_bereinigungIMM;
		private readonly DateTime m_stichtag;
		private readonly int m_jahr;
		private readonly int m_alternative;
		private readonly GewichteFinanzrating m_gewichte;
		private readonly RatingKennzahlen rconstants;

		public MWFinanzrating (GewichteFinanzrating g, bool bereinigungIMM, IDocument doc, int jahr, int alternative, RatingKennzahlen kz)
		{
			m_sim = SimResult.Findings.Wrap (doc);
			m_bereinigungIMM = bereinigungIMM;
			var Jahresabschluesse = doc.PlanJahresabschluesse ();
			var jl = Jahresabschluesse [0];
			// The reference date is the first plan statement's end date moved forward by jahr
			// years, so jahr 2 lands two years after that statement.
			m_stichtag = jl.enddate.AddYears (jahr);
			rconstants = kz;
			m_jahr = jahr;
			m_alternative = alternative;
			m_gewichte = g;
		}

		public bool BereinigungIMM ()
		{
			return m_bereinigungIMM;
		}

		public string Bezeichnung ()
		{
			return stichtag ().Year.ToString ();
		}

		public double[] Finanzkennzahlen ()
		{
			double[] kennzahlen = new double[rconstants.kennzahlen.Length];
			// A ratio becomes NaN when there are no findings, no result cell for that member, year
			// and alternative, or no conditional mean.
			for (int i = 0; i < kennzahlen.Length; i++) {
				if (m_sim.Content != null) {
					var e = m_sim.Content.Result [rconstants.kennzahlen [i].member, m_jahr, m_alternative];
					if (e != null) {
						if (e.conditionalmw.HasValue)
							kennzahlen [i] = e.conditionalmw.Value;
						else
							kennzahlen [i] = double.NaN;
					} else
						kennzahlen [i] = double.NaN;
				} else
					kennzahlen [i] = double.NaN;
			}

			return kennzahlen;
		}

		public double Rating ()
		{
			// DeltaParam(0, 0) passes no shift to the rating, and the weights' Smooth setting
			// controls smoothing.
			return Finanzen.Rating (Finanzkennzahlen (), rconstants, m_gewichte.Smooth, new DeltaParam (0, 0));
		}

		public RatingKennzahlen RatingKennzahlen ()
		{
			return rconstants;
		}

		public DateTime stichtag ()
		{
			return m_stichtag;
		}

		public IFinanzrating Vorjahr ()
		{
			// Returning null gives a simulated rating no previous-year link.
			return null;
		}
	}
}
