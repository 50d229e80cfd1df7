/*
 * Holds one figure's value and its previous-year value. The rating is computed once in the
 * constructor, by the rating function the figure creates, without delta parameters.
 */
namespace teldarel.data
{
	using System;
	using System.Diagnostics;

	[DebuggerDisplay("RatingBewertung {Kennzahl.member} {m_value}")]
	public class RatingBewertung
	{
		protected readonly RatingKennzahl m_kennzahl;
		protected readonly double m_value;
		protected readonly double m_vorjahresvalue;
		protected readonly bool smooth;
		protected readonly double m_rating;

		public RatingBewertung(RatingKennzahl kennzahl, double value, bool smooth, double vorjahresvalue)
		{
			if (kennzahl == null)
				throw new ArgumentNullException("Kennzahl in RatingBewertung");

			// The smooth flag picks the interpolating function or the stepped one.
			RatingFunction rf = kennzahl.CreateRatingFunction(smooth);

			m_kennzahl = kennzahl;
			m_value = value;
			m_vorjahresvalue = vorjahresvalue;
			this.smooth = smooth;

			m_rating = rf.Rating(m_value, null).rating;
		}

		public int Int_rating()
		{
			// Smooth ratings are rounded, using Math.Round's default banker's rounding, so 2.5
			// gives 2 and 2.6 gives 3. Stepped ratings are floored, so 2.6 gives 2.
			if (smooth)
				return (int)Math.Round(m_rating);
			else
				return (int)Math.Floor(m_rating);
		}

		public double rating()
		{
			return m_rating;
		}

		public RatingKennzahl Kennzahl
		{
			get { return m_kennzahl; }
		}

		public double Value
		{
			get { return m_value; }
		}

		public double VorjahresValue
		{
			get { return m_vorjahresvalue; }
		}
	}
}
