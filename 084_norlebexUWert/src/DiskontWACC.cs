using System;
using Investigator;
using Evdavik.TimeSeries;
// using norlebex.Bewertung;

namespace norlebex.UWert
{
    /// <summary>
    /// Discounts with a year-dependent rate from the wacc array, compounding the factors
    /// cumulatively; negative payments use the rate plus a correction.
    /// </summary>
    public class DiskontWACC : IDiskont
    {
        double[] m_wacc;
        double m_zinskorrekturnegative;

        public DiskontWACC(double[] wacc, double zinskorrekturnegative)
        {
            m_wacc = wacc;
            m_zinskorrekturnegative = zinskorrekturnegative;
            Reset();
        }

        int m_year;
        double positive, negative;

        public void Reset()
        {
            m_year = -1;
            positive = 1;
            negative = 1;
        }

        public void StepTo(int year)
        {
            // Stepping back resets, then each missing year is multiplied in. For example, wacc
            // {0.05, 0.06} with correction 0.01 and StepTo(1) gives positive 1.05·1.06 = 1.113 and
            // negative 1.06·1.07 = 1.1342. Years at or past the array length throw.
            if (year < m_year) Reset();

            if (year >= m_wacc.Length) throw new InvalidOperationException(string.Format("Requesting WACC of {0} but WACC is only present up to year {1}", year, m_wacc.Length));
            while (m_year < year)
            {
                positive *= 1 + m_wacc[++m_year];
                negative *= 1 + m_wacc[m_year] + m_zinskorrekturnegative;
            }
        }

        public double Diskont(double zahlung)
        {
            if (zahlung < 0) return zahlung / negative;
            return zahlung / positive;
        }

        public double EinzelDiskontFaktor(double zahlung, int year)
        {
            
            if (zahlung < 0) return m_wacc[year] + m_zinskorrekturnegative;
            return m_wacc[year];
        }

        public double CurrentDiskontFaktor(double zahlung)
        {
            if (zahlung < 0) return negative;
            return positive;
        }
    }


}
