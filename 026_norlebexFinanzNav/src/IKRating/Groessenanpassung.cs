namespace norlebex.FinanzNav.IKRating {
	using System;

	/// <summary>
	/// Groessenanpassung
	/// </summary>
	public class Groessenanpassung {

		/// <summary>
		/// grenze
		/// </summary>
		public double grenze;

		/// <summary>
		/// konstante
		/// </summary>
		public double konstante;

		/// <summary>
		/// multiplikator
		/// </summary>
		public double multiplikator;

		/// <summary>
		/// Anpassung
		/// </summary>
		/// <param name="betriebsleistung"></param>
		/// <returns></returns>
		public double Anpassung(double betriebsleistung) {
			// At or below grenze no size adjustment applies; the guard also keeps Math.Log away
			// from zero and negative values.
			if (betriebsleistung <= grenze) {
				return 0.0;
			}
			return konstante + (multiplikator * Math.Log(betriebsleistung));
		}
	}
}
