using System;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Die Instrumenttypen.
	/// </summary>
	[Flags]
	public enum InstrumentTyp
	{
		/// <summary>
		/// Zins-Cap
		/// </summary>
		ZinsCap = 2,
				
		/// <summary>
		/// Zins-Collar
		/// </summary>
		ZinsCollar = 1,
				
		/// <summary>
		/// Zins-Floor
		/// </summary>
		ZinsFloor = 4,

		/// <summary>
		/// Swaps
		/// </summary>
		Swap = 8,
				
		/// <summary>
		/// Swaptions
		/// </summary>
		Swaption = 16,
				
		/// <summary>
		/// Löschung
		/// </summary>
		Loeschung  = 32,

		/// <summary>
		/// Tilgungsaussetzung
		/// </summary>
		Tilgungsaussetzung = 64,
		
		/// <summary>
		/// Konvertierung in fixen Zins
		/// </summary>
		Zinsaenderung = 128,
		
		/// <summary>
		/// Sonderzahlung
		/// </summary>
		Sonderzahlung = 256,

		/// <summary>
		/// Garantie (the instruments offered for overdraft credits)
		/// </summary>
		Garantie = 512
	}
}
