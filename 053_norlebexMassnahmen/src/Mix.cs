using System;

namespace teldarel.data
{
	/// <summary>
	/// Scenario mixes (alternatives) as flags: bit n is alternative n. Named mixes are the
	/// alternatives the planning uses by name.
	/// </summary>
	[Flags]
	public enum Mix
	{
		None = 0,
		Mix0 = 1, Mix1 = 2, Mix2 = 4, Mix3 = 8, Mix4 = 16, Mix5 = 32, Mix6 = 64, Mix7 = 128, Mix8 = 256,
		/// <summary>all mixes</summary>
		Mix31 = 0x7FFFFFFF,
		A = Mix31,
		/// <summary>all mixes except the first (regular) one</summary>
		xNOT00 = Mix31 & ~Mix0,
		Regulaer = Mix0, Regular = Mix0,
		MitSanierung = Mix1,
		KreditInstrumente = Mix2,
		/// <summary>mixes with measures (Massnahmen), bank and credit instruments</summary>
		MBK = Mix1 | Mix2,
	}
}
