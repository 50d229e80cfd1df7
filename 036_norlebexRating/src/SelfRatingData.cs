/*
 * Holds four self-assessed scores as doubles, with NaN meaning "not entered".
 */
using System;

namespace norlebex.Rating
{
	public class SelfRatingData
	{
		#region members

		protected double m_erfolgspotentiale;
		protected double m_branchen;
		protected double m_bankbeziehung;
		protected double m_risiko;

		#endregion

		public SelfRatingData()
		{
			// Every score starts as NaN, so readers can tell an unset value from a real one.
			m_erfolgspotentiale = double.NaN;
			m_branchen          = double.NaN;
			m_bankbeziehung     = double.NaN;
			m_risiko            = double.NaN;
		}

		public double erfolgspotentiale 
		{
			get { return this.m_erfolgspotentiale; }
			set { this.m_erfolgspotentiale = value; }
		}

		public double branchen 
		{
			get { return this.m_branchen; }
			set { this.m_branchen = value; }
		}

		public double bankbeziehung 
		{
			get { return this.m_bankbeziehung; }
			set { this.m_bankbeziehung = value; }
		}

		public double risiko15 
		{
			// Clamps the risk score to the range 1 to 5 on read: 7 gives 5 and 0 gives 1. NaN
			// passes through Math.Min and Math.Max, so an unset value stays NaN. The setter stores
			// the value unclamped.
			get { return Math.Max(Math.Min(m_risiko,5),1); }
			set { this.m_risiko = value; }
		}
	}
}
