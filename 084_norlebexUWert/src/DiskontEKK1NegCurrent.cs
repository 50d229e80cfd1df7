/*
 * Keeps two running discount products for the cost of equity, one for positive payments and one
 * for negative ones. StepTo advances them year by year: each year reads the equity ratio from the
 * simulation results through EKKResult and asks the IEKK for that year's rate. The negative
 * product multiplies by 1 + 2·korrektur − rate instead of 1 + rate. Diskont and
 * CurrentDiskontFaktor choose a product by the payment's sign, so StepTo must reach the wanted
 * year first.
 */
using System;
using Investigator;
using Evdavik.TimeSeries;

namespace norlebex.UWert
{
	public class DiskontEKK1NegCurrent : IDiskont, IMath
	{
		private IEKK m_ekk;
		private int m_year;
		private double m_negative;
		private double m_positive;
		readonly double m_korrektur;
		SimResultAlternative m_sra;

		public DiskontEKK1NegCurrent(IEKK ek, SimResultAlternative sra, double zinskorrekturnegative)
		{
			m_ekk = ek;
			m_sra = sra;
			m_korrektur = zinskorrekturnegative;
			Reset();
		}

		public void Reset()
		{
			// Year −1 with both factors at 1 means no year is compounded yet; the first StepTo(0)
			// multiplies in year 0.
			m_year = -1;
			m_negative = 1;
			m_positive = 1;
		}

		public void StepTo(int year)
		{
			// The products cannot be undone, so stepping back recomputes from the start. Example:
			// korrektur 0.01, rate 0.08 in years 0 and 1; StepTo(1) gives positive 1.08² = 1.1664
			// and negative 0.94² = 0.8836.
			if (year < m_year) Reset();
			while (m_year < year)
			{
				m_positive *= (1 + m_ekk.Eigenkapitalkosten(new EKKResult(m_sra, ++m_year)));
				m_negative *= (1 + 2 * m_korrektur - m_ekk.Eigenkapitalkosten(new EKKResult(m_sra, m_year)));
			}
		}

		public double Diskont(double zahlung)
		{
			if (zahlung < 0) return zahlung / m_negative;
			return zahlung / m_positive;
		}

		public double EinzelDiskontFaktor(double zahlung, int year)
		{
			// Gives the bare yearly term without the leading 1 used in StepTo.
			if (zahlung < 0) return 2 * m_korrektur - m_ekk.Eigenkapitalkosten(new EKKResult(m_sra, year));
			return m_ekk.Eigenkapitalkosten(new EKKResult(m_sra, year));
		}

		public double CurrentDiskontFaktor(double zahlung)
		{
			if (zahlung < 0) return m_negative;
			return m_positive;
		}

		public string Formula(DescriptionType type, NamedMathParameters param, Supplys supplys)
		{
			IMath konstante = param["konstante"];
			IMath korrektur = param["korrektur"];
			IMath zahlung = param["zahlung"];
			// HasFlag with two flags needs both Symbolic and Short set; any other type throws.
			if (type.HasFlag(DescriptionType.Symbolic | DescriptionType.Short))
			{
				string[,] elements = new string[2, 2]
				{
					{ Sequences.Exponent("(1+{0})", "t"), ",<i>falls {2}&gt;=0</i>" },
					{ Sequences.Exponent("(1-{0} + 2 * {1})", "t"), ",<i>falls {2}&lt;0</i>"}
				};
				return string.Format("<bracket mode='curly' side='left'>"+Sequences.Matrix(elements,"MiddleLeft")+"</bracket>", konstante.Formula(DescriptionType.Full,param, supplys), korrektur.Formula(DescriptionType.Full, param, supplys), zahlung.Formula(DescriptionType.Full, param, supplys));
			}
			else throw new NotSupportedException();
		}
	}
}
