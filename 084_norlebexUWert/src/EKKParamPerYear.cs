/*
 * Holds a fixed equity ratio to pass to an IEKK.
 */
namespace norlebex.UWert
{
	public class EKKParamPerYear : IEKKParameter
	{
		private readonly double m_ekq;

		public EKKParamPerYear(double ekq)
		{
			m_ekq = ekq;
		}

		public double eigenkapitalquote => m_ekq;
	}
}
