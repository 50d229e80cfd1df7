/*
 * Extends the WACC parameters of one year with the alternative, default flag, conditional default
 * probability and valuation figures that SaniJahresabschluss fills per period.
 */
using norlebex.UWert;

namespace norlebex.Sanierung.Kredite
{
	public class UWSaniParameter : WACCParameter
	{
		public readonly int alternative;
		/// <summary>
		/// Overwritten each loop from the abort condition, or held false when there is none.
		/// </summary>
		public bool Ausfall;
		public double BedingterAusfall;

		public double diskont;
		public double freecashflow;
		public double Jahresueberschuss;

		public double wacc;

		public UWSaniParameter(int year, int alternative)
			: base(year)
		{
			this.alternative = alternative;
		}
	} // class UWSaniParameter
} // namespace norlebex.Sanierung.Kredite
