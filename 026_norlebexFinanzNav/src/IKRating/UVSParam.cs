namespace norlebex.FinanzNav.IKRating {
	using System;

	/// <summary>
	/// UVSParam
	/// </summary>
	public class UVSParam : Param {

		/// <summary>
		/// UVSParam
		/// </summary>
		/// <param name="t"></param>
		public UVSParam(ScoreTransformation t) : base(t) { }

		/// <summary>
		/// ScoreStd
		/// </summary>
		/// <param name="kennzahlvalue"></param>
		/// <returns></returns>
		public override double ScoreStd(double kennzahlvalue) {
			// Only the standardised score is capped at 2; Score1Weighted, used for the rating,
			// stays uncapped.
			return Math.Min(2.0, ((Score0(transformation.EDF(kennzahlvalue)) - transformation.MW) / transformation.StdAbw));
		}
	}
}
