/*
 * Wraps a year's "impliziterZinssatz" property as the interest rate on debt.
 */
using Evdavik.Properties;

namespace norlebex.UWert
{
	public class FKKResult : IFKKParameter
	{
		double m_mw;

		public FKKResult(PropertyProvider jahr)
		{
			m_mw = jahr["impliziterZinssatz"];
		}

		public double fremdkapitalzins => m_mw;
	}
}
