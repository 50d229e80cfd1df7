/*
 * Enumerations for income kinds, option outcomes, payment multipliers and contract phases.
 */
using System;

namespace norlebex.Immo.Simulation
{
	public enum IncomeType { realnk, coldrent, pauschalnk }

	/// <summary>
	/// Flags combine, so Done together with Successfull is 3.
	/// </summary>
	[Flags]
	public enum OptionsFlag { None = 0, Done = 1, Successfull = 2 }

	public enum PaymentFlag { None = 0, MultiplyColdRent = 1, MultiplyWarmRent=2, MultiplySpace=3 }

	public enum cphase { unknown=0, erstvermietung=1, option=2, verlaengerung=3, bankrott=4, empty=5 }
}
