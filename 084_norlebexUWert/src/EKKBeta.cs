/*
 * Cost of equity is rlz + beta·(emr − rlz); the beta is exposed as Variable so it can be set from
 * outside. The parameter is ignored. Example: rlz 0.02, emr 0.07, beta 1.2 gives 0.08.
 */
using System;
using static Evdavik.Aggr.ZielwertSuche;

namespace norlebex.UWert
{
	public class EKKBeta : IEKK, IVariable
	{
		public Double EquityBeta;
		protected readonly Double m_emr;
		protected readonly Double m_rlz;

		public EKKBeta(double rlz,double emr)
		{
			m_rlz = rlz;
			m_emr = emr;
		}

		public double Eigenkapitalkosten(IEKKParameter param)
		{
			return m_rlz + EquityBeta * (m_emr - m_rlz);
		}

		public EKKParameterRequested ParameterRequested()
		{
			return EKKParameterRequested.none;
		}

		public Double Variable { get { return EquityBeta; } set { EquityBeta = value; } }
	}
}
