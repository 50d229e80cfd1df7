/*
 * Chooses the discounting object and the formula parameters according to which equity-cost value
 * the IEKK requests: none, the first year's or the current year's.
 */
using System;
using Investigator;
using Evdavik.TimeSeries;

namespace norlebex.UWert
{
    public static class DiskontEKK
    {
        public static IDiskont CreateDiskont(IEKK ek, SimResultAlternative sim, double rlz)
        {

            // FirstYear and None both give a constant rate with separate handling of negative
            // payments: FirstYear's rate comes from the year-0 result and None's is computed with
            // null. CurrentYear uses a per-year discounter. Any other request value returns null.
            if (ek.ParameterRequested() == EKKParameterRequested.FirstYear) return new DiskontConstant1Neg(ek.Eigenkapitalkosten(new EKKResult(sim, 0)), rlz);
            if (ek.ParameterRequested() == EKKParameterRequested.CurrentYear) return new DiskontEKK1NegCurrent(ek, sim, rlz);
            if (ek.ParameterRequested() == EKKParameterRequested.None) return new DiskontConstant1Neg(ek.Eigenkapitalkosten(null), rlz);

            return null;
        }

        public static string Formula(IMath ekk, DescriptionType dtype, IEKK ek, IMath rlz, IMath zahlung, Supplys supplies)
        {
            // Builds the named parameters that the equity-cost formula refers to. The Konstante
            // symbol changes with the request mode, and the formula is rendered in its inner form.
            NamedMathParameters param = new NamedMathParameters();
            param["Korrektur"] = rlz;
            param["Zahlung"] = zahlung;
            if (ek.ParameterRequested() == EKKParameterRequested.FirstYear) param["Konstante"] = new DescriptionItem("EKK0", typeof(double), Sequences.Index("EKK", "0"));
            if (ek.ParameterRequested() == EKKParameterRequested.CurrentYear) param["Konstante"] = new DescriptionItem("EKKt", typeof(double), Sequences.Index("EKK", "t"));
            if (ek.ParameterRequested() == EKKParameterRequested.None) param["Konstante"] = new DescriptionItem("kEK", typeof(double), Sequences.Index("k", "EK"));
            
            return ekk.Formula(DescriptionType.ExternExpression | DescriptionType.InnerFunction, param, supplies);
        }


    }


}
