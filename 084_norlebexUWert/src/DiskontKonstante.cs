/*
 * Provides two constant-rate discounting objects that step year by year and keep a running
 * cumulative factor. Callers Reset, then StepTo a year, before calling Diskont or
 * CurrentDiskontFaktor, which read the factor for the last year stepped to. Year 0 already applies
 * one full factor. DiskontConstant1Neg keeps separate factors for positive and negative payments.
 * Formula renders the discount term as markup from named parameters.
 */
using System;
using Investigator;
using Evdavik.TimeSeries;
// using norlebex.Bewertung;

namespace norlebex.UWert
{
    /// <summary>
    /// konstant is the yearly factor itself, not a rate, since EinzelDiskontFaktor returns konstant
    /// minus 1.
    /// </summary>
    public class DiskontConstant : IDiskont, IMath
    {
        double m_konstant;

        public DiskontConstant(double konstant)
        {
            m_konstant = konstant;
            Reset();
        }

        int m_year;
        double m_diskount;

        public void Reset()
        {
            // m_year -1 with factor 1 means nothing has been stepped yet.
            m_year = -1;
            m_diskount = 1;
        }

        public void StepTo(int year)
        {
            // Stepping to the same year again leaves the factor unchanged. Year 0 sets a single
            // factor, and the next year multiplies once more. Any other jump, including one
            // backwards, recomputes konstant^(year+1); for example, konstant 1.05 stepped to year
            // 2 gives 1.05^3 = 1.157625.
            if (year == m_year) return;

            if (year == 0) m_diskount = m_konstant;
            else if (year == m_year + 1) m_diskount *= m_konstant;
            else m_diskount = Math.Pow(m_konstant, year+1 );

            m_year = year;
        }

        public double Diskont(double zahlung)
        {
            return zahlung / m_diskount;
        }

        public double EinzelDiskontFaktor(double zahlung, int year)
        {
            return m_konstant-1;
        }

        public double CurrentDiskontFaktor(double zahlung)
        {
           return m_diskount;
        }

        /// <summary>
        /// Renders parameter "konstante" in its outer form raised to the power t. The type must
        /// carry both ExternExpression and InnerFunction; otherwise it throws.
        /// </summary>
        public string Formula(Investigator.DescriptionType type, NamedMathParameters param, Supplys supplies)
        {
            IMath konstante = param["konstante"];
            if (type.HasFlag(DescriptionType.ExternExpression | DescriptionType.InnerFunction))
            {
                return string.Format(Sequences.Exponent("({0})", "t"), konstante.Formula(DescriptionType.ExternExpression | DescriptionType.OuterFunction, param, supplies));
            }
            throw new NotSupportedException();
        }

        public string FormulaEinzel(Investigator.DescriptionType type, NamedMathParameters param, Supplys supplies)
        {
            IMath konstante = param["konstante"];
           
            if (type.HasFlag(DescriptionType.ExternExpression | DescriptionType.InnerFunction))
            {
                return konstante.Formula(DescriptionType.ExternExpression | DescriptionType.OuterFunction, param, supplies);
            }
            throw new NotSupportedException();
        }
    }

    public class DiskontConstant1Neg : IDiskont, IMath
    {
        int m_year;
        double positive, negative;
        readonly double posfakt, negfakt;

        /// <summary>
        /// posfakt = 1 + konstant applies to non-negative payments and negfakt = 1 + 2·korrektur −
        /// konstant to negative ones. With konstant 0.08 and korrektur 0.02 these are 1.08 and
        /// 0.96.
        /// </summary>
        public DiskontConstant1Neg(double konstant, double zinskorrekturnegative)
        {
            posfakt = 1+konstant;
            negfakt = 1+2*zinskorrekturnegative-konstant;
            Reset();
        }

        
        public void Reset()
        {
            m_year = -1;
            positive = 1;
            negative = 1;
        }

        public void StepTo(int year)
        {
            // Stepping back resets first so the cumulative factors restart. Same-year steps are
            // ignored, year 0 and the next year multiply once, and other jumps use Pow with
            // exponent year+1.
            if (year < m_year) Reset();
            if (year == m_year) return;

            if (year == 0)
            {
                positive = posfakt;
                negative = negfakt; 
            }
            else if (year == m_year + 1)
            {
                positive *= posfakt;
                negative *= negfakt;
            }
            else 
            {
                positive = Math.Pow(posfakt, year+1);
                negative = Math.Pow(negfakt, year+1);
            }

            m_year = year;
        }

        public double Diskont(double zahlung)
        {
            // A zero payment counts as non-negative. With the example factors at year 0, 100
            // discounts to about 92.59 and −100 to about −104.17.
            if (zahlung < 0) return zahlung / negative;
            return zahlung / positive;
        }

        public double EinzelDiskontFaktor(double zahlung, int year)
        {

            if (zahlung < 0) return negfakt - 1;
            return posfakt - 1;
        }

        public double CurrentDiskontFaktor(double zahlung)
        {
            if (zahlung < 0) return negative;
            return positive;
        }

        public string Formula(Investigator.DescriptionType type, NamedMathParameters param, Supplys supplys)
        {
            IMath konstante = param["konstante"];
            IMath korrektur = param["korrektur"];
            IMath zahlung = param["zahlung"];
            if (type.HasFlag(DescriptionType.ExternExpression | DescriptionType.InnerFunction))
            {
                // A two-row case distinction in curly braces. Placeholders 0, 1 and 2 are filled
                // with the outer forms of the konstante, korrektur and zahlung parameters.
                string[,] e = {
                    { Sequences.Exponent("(1+{0})","t") , ",<i>falls {2}&gt;=0</i>"},
                    { Sequences.Exponent("(1-{0} + 2 * {1})","t"), ",<i>falls {2}&lt;0</i>"}
                };

                return string.Format(
                   "<bracket mode='curly' side='left'>" + Sequences.Matrix(e, "MiddleLeft") + "</bracket>",
                   konstante.Formula(DescriptionType.ExternExpression | DescriptionType.OuterFunction, param, supplys)
                    , korrektur.Formula(DescriptionType.ExternExpression | DescriptionType.OuterFunction, param, supplys)
                    , zahlung.Formula(DescriptionType.ExternExpression | DescriptionType.OuterFunction, param, supplys)
                    );
            }
            throw new NotSupportedException();
        }

    }
}
