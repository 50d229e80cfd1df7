/*
 * Base class for rating functions, which map a figure's value onto bands bounded by its
 * thresholds. The constructor pads the thresholds with a best bound and a worst bound, each either
 * configured or extrapolated by half a band. Subclasses supply Rating and CompareString.
 * ToCodeString combines CompareString with ResultString to emit a C# if/else chain that assigns
 * r_<member> and, when needed, w_<member>.
 */
namespace teldarel.data
{
	using Evdavik.Compiler;
	using System;
	using System.Collections.Generic;
	using System.Globalization;

	public abstract class RatingFunction
	{
		protected readonly RatingKennzahl m_Kennzahl;
		/// <summary>
		/// Index 0 holds the best bound, indices 1 to n the configured thresholds, and n+1 the
		/// worst bound.
		/// </summary>
		protected readonly double[] werte;
		protected Result m_worst;
		protected Result m_best;

		public abstract Result Rating(double value, DeltaParam DeltaParam);

		protected internal abstract string CompareString { get; }

		protected RatingFunction(RatingKennzahl kennzahl)
		{
			m_Kennzahl = kennzahl;
			werte = new double[kennzahl.werte.Length + 2];
			for (int i = 1; i <= kennzahl.werte.Length; i++)
				werte[i] = kennzahl.werte[i - 1];

			if (kennzahl.bestcase.HasValue)
				werte[0] = kennzahl.bestcase.Value;
			else
				werte[0] = werte[1] + (werte[1] - werte[2]) / 2;

			if (kennzahl.worstcase.HasValue)
				werte[kennzahl.werte.Length + 1] = kennzahl.worstcase.Value;
			else
				werte[kennzahl.werte.Length + 1] = (werte[kennzahl.werte.Length] - werte[kennzahl.werte.Length - 1]) / 2 + werte[kennzahl.werte.Length];

			m_best = new Result(0, m_Kennzahl);
			m_worst = new Result(m_Kennzahl.werte.Length, m_Kennzahl);
		}

		protected virtual string ResultString(int i)
		{
			return i.ToString(NumberFormatInfo.InvariantInfo) + ".0";
		}

		public virtual void ToCodeString(CodeGeneratorArguments cga, List<string> lines, ref string wstring, bool WithDelta, bool Smooth)
		{
			// A weight variable is declared only when the weights are not fixed. Its text is also
			// handed back through wstring.
			if (m_Kennzahl.FixedWeight1 == false)
			{
				wstring = string.Format("double w_{0}=(double){1};", Member, m_Kennzahl.Weight);
				lines.Add(wstring);
			}

			lines.Add("temp = " + Member + cga.CodeCalling.Convention(Member) + ";");
			lines.Add("double r_" + Member + ";");

			// Smooth mode tests from the padded best bound through the worst bound. Stepped mode
			// tests werte[1] through werte[n], so thresholds 10, 20 and 30 give three tests before
			// the else.
			int currentIndex = (Smooth ? 0 : 1);
			lines.Add(string.Format("if (temp{3}{1}) {{ r_{0} = {2}; {4}}}", Member,
				ToDoubleString(werte[currentIndex]), 
				"1.0",
				CompareString,
				(m_Kennzahl.FixedWeight1 || m_Kennzahl.Weight1 == m_Kennzahl.Weight) ? string.Empty : string.Format("w_{0}=(double){1};", Member, m_Kennzahl.Weight1)));

			for (int i = 1 + currentIndex; i <= werte.Length - 1 - currentIndex; i++)
				lines.Add(string.Format("else if (temp{3}{1}) r_{0} = {2};", Member, ToDoubleString(werte[i]), ResultString(i), CompareString));

			// The fallthrough branch always assigns 5.0 and, unless the weights are fixed,
			// Weight5.
			lines.Add("else { r_" + Member + " = 5.0; \r\n" + ((m_Kennzahl.FixedWeight1 || m_Kennzahl.Weight5 == m_Kennzahl.Weight) ? string.Empty : string.Format("w_{0}=(double){1};", Member, m_Kennzahl.Weight5)) + " }");
		}

		public string Member
		{
			get { return m_Kennzahl.member; }
		}

		protected string ToDoubleString(double d)
		{
			// Whole numbers get a trailing ".0", so generated literals are doubles: 3 becomes
			// "3.0" and 2.5 stays "2.5".
			if (d > 0)
				if (d == Math.Floor(d))
					return d.ToString() + ".0";
				else
					return d.ToString(NumberFormatInfo.InvariantInfo);
			else if (d == 0)
				return "0.0";
			else if (d == Math.Ceiling(d))
				return d.ToString() + ".0";
			else
				return d.ToString(NumberFormatInfo.InvariantInfo);
		}

		public struct Result
		{
			// das Rating
			public double rating;

			// die Gewichtung
			public int weight;

			public Result(double rating, RatingKennzahl kennzahl)
			{
				this.rating = rating;

				// A Weight of 0 forces weight 1. Otherwise ratings at or below 0 take Weight1,
				// ratings at or above the threshold count take Weight5, and all others take
				// Weight. For example, the smooth best of -0.5 gets Weight1.
				if (kennzahl.Weight == 0)
					weight = 1;
				else if (rating <= 0.0)
					weight = kennzahl.Weight1;
				else if (rating >= kennzahl.werte.Length)
					weight = kennzahl.Weight5;
				else
					weight = kennzahl.Weight;
			}
		}
	}
}
