/*
 * Chooses how cost of debt is discounted, by what the IFKK requests. The choices are a constant
 * factor from the first plan year, the year-by-year DiskontFKKCurrent, or a constant computed
 * without a parameter. Formula builds the matching symbolic description by filling "Konstante" for
 * the same three cases.
 */
using Investigator;
using Evdavik.Properties;
using Evdavik.TimeSeries;
using System;

namespace norlebex.UWert
{
	public static class DiskontFKK
	{
		public static IDiskont CreateDiskont(IFKK fk,PropertyProvider[] jahr)
		{
			// Any other requested value makes CreateDiskont return null.
			if (fk.ParameterRequested() == EKKParameterRequested.FirstYear) return new DiskontConstant(1 + fk.Fremdkapitalkosten(new FKKResult(jahr[0])));
			else if (fk.ParameterRequested() == EKKParameterRequested.CurrentYear) return new DiskontFKKCurrent(fk, jahr);
			else if (fk.ParameterRequested() == EKKParameterRequested.none) return new DiskontConstant(1 + fk.Fremdkapitalkosten(null));
			else return null;
		}

		public static string Formula(Supplys supplies, IMath fkk, DescriptionType dtype,IFKK fk, IMath rlz, IMath zahlung)
		{
			NamedMathParameters param = new NamedMathParameters();
			param["Korrektur"] = rlz;
			param["Zahlung"] = zahlung;
			// At most one of these three branches applies; for any other requested value,
			// "Konstante" stays unset.
			if (fk.ParameterRequested() == EKKParameterRequested.FirstYear) param["Konstante"] = new DescriptionItem("FKK0", typeof(double), Sequences.Index("FKK","0"));
			if (fk.ParameterRequested() == EKKParameterRequested.CurrentYear) param["Konstante"] = new DescriptionItem("FKKt", typeof(double), Sequences.Index("FKK", "t"));
			if (fk.ParameterRequested() == EKKParameterRequested.none) param["Konstante"] = new DescriptionItem("kFK", typeof(double), Sequences.Index("1+k", "FK"));
			return fkk.Formula(DescriptionType.Symbolic | DescriptionType.Short, param, supplies);
		}
	}
}
