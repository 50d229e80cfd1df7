/*
 * Compounds the cost of debt year by year from each plan year's implied interest rate, read
 * through FKKResult. Years past the end of jahr reuse the last entry. Diskont divides by the
 * running product whatever the payment's sign, and Description writes a two-case display formula
 * into the list.
 */
using System;
using System.Collections.Generic;
using Investigator;
using Evdavik.Properties;
using Evdavik.TimeSeries;

namespace norlebex.UWert
{
	public class DiskontFKKCurrent : IDiskont
	{
		private IFKK m_FKK;
		private int m_year;
		private double m_diskount;
		PropertyProvider[] jahr;

		public DiskontFKKCurrent(IFKK ek,PropertyProvider[] jahr)
		{
			m_FKK = ek;
			this.jahr = jahr;
			Reset();
		}

		public void Reset()
		{
			m_year = -1;
			m_diskount = 1;
		}

		public void StepTo(int year)
		{
			// Going back resets and recomputes from year 0. Example: two plan years with rates
			// 0.05 and 0.06; StepTo(2) gives 1.05·1.06·1.06 = 1.17978.
			if (year < m_year) Reset();
			while (m_year < year) m_diskount *= (1 + m_FKK.Fremdkapitalkosten(new FKKResult(jahr[Math.Min(++m_year, jahr.Length - 1)])));
		}

		public double Diskont(double zahlung)
		{
			return zahlung / m_diskount;
		}

		public double EinzelDiskontFaktor(double zahlung, int year)
		{
			// Returns the plain rate for the year, without adding 1; the years after the plan take the last plan year's.
			return m_FKK.Fremdkapitalkosten(new FKKResult(jahr[Math.Min(year, jahr.Length - 1)]));
		}

		public double CurrentDiskontFaktor(double zahlung)
		{
			return m_diskount;
		}

		public void Description(DescriptionType dtype,List<string> content, string konstante, string korrektur, string zahlung)
		{
			string[,] elements = new string[2, 2]
			{
				{ Sequences.Exponent("(1+{0})", "t"), ",falls {2}&gt;=0" },
				{ Sequences.Exponent("(1-{0} + 2 * {1}) - FKK(t)", "t"), ",falls {2}&lt;0"}
			};
			content.Add(string.Format("Diskont=<bracket mode='curly' side='left'>" + Sequences.Matrix(elements, "MiddleLeft") + "</bracket>", konstante, korrektur, zahlung));
		}
	}
}
