/*
 * Turns a figure's value into a continuous rating for thresholds that ascend. Values at or below
 * the best bound return the best result and values above the worst bound return the worst. A value
 * in between is interpolated linearly inside its threshold band. ResultString writes the matching
 * interpolation as text for generated code.
 */
namespace teldarel.data
{
	using System.Globalization;

	public class RatingAufsteigendSmooth : RatingFunction
	{
		public RatingAufsteigendSmooth(RatingKennzahl kennzahl) : base(kennzahl)
		{
			// Best and worst sit half a step beyond the base defaults, so smooth ratings run from
			// -0.5 to the threshold count plus 0.5.
			m_best = new Result(-0.5, m_Kennzahl);
			m_worst = new Result(m_Kennzahl.werte.Length + 0.5, m_Kennzahl);
		}

		public override Result Rating(double value, DeltaParam DeltaParam)
		{
			if (double.IsNaN(value))
				return new Result(double.NaN, m_Kennzahl);

			if (value <= werte[0])
				return m_best;

			for (int i = 1; i < werte.Length; i++)
				if (value <= werte[i])
					return new Result((i - 0.5) - (value - werte[i]) / (werte[i - 1] - werte[i]), m_Kennzahl);

			return m_worst;
		}

		// i von 1 bis werte.Length-1
		protected override string ResultString(int i)
		{
			double divider = 1.0;
			// The first and last bands use half the slope.
			if ((i == 1) | (i == werte.Length - 1))
				divider = 2.0;

			double constant = i + 0.5;
			if (i == werte.Length - 1)
				constant -= 0.5;

			// Each sign of werte[i] gets its own format, so the emitted text never holds a sign
			// pair such as "+ -".
			if (werte[i] > 0.0)
				return string.Format(NumberFormatInfo.InvariantInfo, "{0} + {1}/{2} - temp/{2}",
							ToDoubleString(constant), ToDoubleString(werte[i]), ToDoubleString(divider * (werte[i - 1] - werte[i])));
			else if (werte[i] == 0.0)
				return string.Format(NumberFormatInfo.InvariantInfo, "{0} - temp / {1}",
							ToDoubleString(constant), ToDoubleString(divider * werte[i - 1]));
			else
				return string.Format(NumberFormatInfo.InvariantInfo, "{0} - {1}/{2} - temp / {2}",
							ToDoubleString(constant), ToDoubleString(-werte[i]), ToDoubleString(divider * (werte[i - 1] - werte[i])));
		}

		protected internal override string CompareString
		{
			get { return "<="; }
		}
	}
}
