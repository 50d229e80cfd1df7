/*
 * Takes the mean of the simulated "eigenkapitalquote" result for one year; a missing result gives
 * 0.
 */
using System;
using Evdavik.DropZone;
using Evdavik.Sim;

namespace norlebex.UWert
{
	public class EKKResult : IEKKParameter
	{
		private Double m_mw;

		public EKKResult(SimResultAlternative sra, Int32 year)
		{
			Result r = sra.Result("eigenkapitalquote", year);
			m_mw = r == null ? 0 : r.mw;
		}

		public Double eigenkapitalquote => m_mw;
	}
}
