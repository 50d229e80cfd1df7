using System;

namespace norlebex.IZ
{
	/// <summary>
	/// Present value, internal rate and Baldwin rate of a project with yearly free cash flows
	/// (fcf[i] at the end of plan year i) and quarterly investments (inv[q] paid at the start of
	/// quarter q, i.e. at time q * step years). Used by the wind park's IZ and DCF actions (088).
	/// </summary>
	public static class InternerZinsfuss
	{
		/// <summary>Net present value at rate zins: discounted cash flows minus discounted investments.</summary>
		public static double Barwert(double[] fcf, double[] inv, double zins, double step)
		{
			double q = 1.0 + zins, bw = 0;
			for (int i = 0; i < fcf.Length; i++) bw += fcf[i] / Math.Pow(q, i + 1);
			for (int k = 0; k < inv.Length; k++) if (inv[k] != 0) bw -= inv[k] / Math.Pow(q, k * step);
			return bw;
		}

		/// <summary>
		/// Internal rate: the rate between lower and upper at which the present value is 0
		/// (bisection; the present value must have different signs at the bounds).
		/// </summary>
		public static double ComputeQuartal(double[] fcf, double[] inv, double lower, double upper)
		{
			double fl = Barwert(fcf, inv, lower, 0.25);
			for (int n = 0; n < 200 && upper - lower > 1e-10; n++)
			{
				double mid = (lower + upper) / 2, fm = Barwert(fcf, inv, mid, 0.25);
				if (fm == 0) return mid;
				if ((fm > 0) == (fl > 0)) { lower = mid; fl = fm; }
				else upper = mid;
			}
			return (lower + upper) / 2;
		}

		/// <summary>
		/// Discounted cash flow of plan year period: the year's free cash flow (end of year) minus its
		/// four quarterly investments, discounted to the plan start at rate diskont.
		/// </summary>
		public static double DCF(double fcf, double[] quartalsInvestitionen, double diskont, int period)
		{
			double q = 1.0 + diskont, dcf = fcf / Math.Pow(q, period + 1);
			for (int k = 0; k < quartalsInvestitionen.Length; k++)
				dcf -= quartalsInvestitionen[k] / Math.Pow(q, period + k * 0.25);
			return dcf;
		}

		/// <summary>
		/// Baldwin rate (modified internal rate): inflows are reinvested at habenzins up to the end of
		/// the horizon, outflows (investments, negative cash flows) are discounted to the start at
		/// sollzins; rate = (end value / start value)^(1/years) - 1. NaN without outflows.
		/// </summary>
		public static double Baldwin(double[] fcf, double[] inv, double habenzins, double sollzins, double step)
		{
			int n = fcf.Length;
			double endwert = 0, anfangswert = 0;
			for (int i = 0; i < n; i++)
			{
				if (fcf[i] >= 0) endwert += fcf[i] * Math.Pow(1 + habenzins, n - (i + 1));
				else anfangswert -= fcf[i] / Math.Pow(1 + sollzins, i + 1);
			}
			for (int k = 0; k < inv.Length; k++) anfangswert += inv[k] / Math.Pow(1 + sollzins, k * step);
			if (anfangswert <= 0 || n == 0) return double.NaN;
			return Math.Pow(endwert / anfangswert, 1.0 / n) - 1;
		}
	}
}
