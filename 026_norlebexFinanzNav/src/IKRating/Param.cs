namespace norlebex.FinanzNav.IKRating {
	using System;

	/// <summary>
	/// Param
	/// </summary>
	public class Param {

		/// <summary>
		/// s1
		/// </summary>
		protected double s1;

		/// <summary>
		/// transformation
		/// </summary>
		protected ScoreTransformation transformation;

		/// <summary>
		/// Param
		/// </summary>
		/// <param name="t"></param>
		public Param(ScoreTransformation t) {
			this.transformation = t;
			// Precomputed gewicht / StdAbw so each evaluation needs one multiplication.
			this.s1 = this.transformation.gewicht / this.transformation.StdAbw;
		}

		/// <summary>
		/// Score0
		/// </summary>
		/// <param name="edf"></param>
		/// <returns></returns>
		protected virtual double Score0(double edf) {
			// Logit of the EDF; an EDF of 0 or 1 or outside that range yields an infinite or NaN
			// score.
			return Math.Log((1.0 / edf) - 1.0);
		}

		/// <summary>
		/// Score1Weighted
		/// </summary>
		/// <param name="kennzahlvalue"></param>
		/// <returns></returns>
		public double Score1Weighted(double kennzahlvalue) {
			// Min and Max both zero means no clamping; otherwise the value is clamped into [Min,
			// Max].
			if (transformation.Min != 0 | transformation.Max != 0) {
				kennzahlvalue = Math.Min(transformation.Max, kennzahlvalue);
				kennzahlvalue = Math.Max(transformation.Min, kennzahlvalue);
			}
			// Clamping here is not applied in ScoreStd, which uses the raw value.
			return this.s1 * (Score0(transformation.EDF(kennzahlvalue)) - transformation.MW);
		}

		/// <summary>
		/// ScoreStd
		/// </summary>
		/// <param name="kennzahlvalue"></param>
		/// <returns></returns>
		public virtual double ScoreStd(double kennzahlvalue) {
			return (Score0(transformation.EDF(kennzahlvalue)) - transformation.MW) / transformation.StdAbw;
		}

		/// <summary>
		/// Kennzahl
		/// </summary>
		public string Kennzahl {
			get {
				return this.transformation.kennzahl;
			}
		}
	}
}
