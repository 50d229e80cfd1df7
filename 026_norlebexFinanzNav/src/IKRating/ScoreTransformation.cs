namespace norlebex.FinanzNav.IKRating {
	using System;
	using System.Xml.Serialization;

	/// <summary>
	/// ScoreTransformation
	/// </summary>
	public class ScoreTransformation {

		/// <summary>
		/// a
		/// </summary>
		public double a;

		/// <summary>
		/// b
		/// </summary>
		public double b;

		/// <summary>
		/// c
		/// </summary>
		public double c;

		/// <summary>
		/// d
		/// </summary>
		public double d;

		/// <summary>
		/// gewicht
		/// </summary>
		public double gewicht;

		/// <summary>
		/// kennzahl
		/// </summary>
		[XmlAttribute]
		public string kennzahl;

		/// <summary>
		/// Max
		/// </summary>
		public double Max;

		/// <summary>
		/// Min
		/// </summary>
		public double Min;

		/// <summary>
		/// MW
		/// </summary>
		public double MW;

		/// <summary>
		/// StdAbw
		/// </summary>
		public double StdAbw;

		/// <summary>
		/// EDF
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		public double EDF(double value) {
			// Once c + d·value reaches 50 the logistic term is treated as zero, avoiding Math.Exp
			// overflow and returning a alone.
			value = this.c + (this.d * value);
			if (value < 50.0) {
				return this.a + (this.b / (1.0 + Math.Exp(value)));
			}
			return this.a;
		}
	}
}
