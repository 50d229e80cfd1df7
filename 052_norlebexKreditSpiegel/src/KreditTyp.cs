using System;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Kreditarten
	/// </summary>
	[Flags]
	public enum KreditTyp : int
	{
		/// <summary>
		/// Kontokorrent
		/// </summary>
		Kontokorrent = 1,
		/// <summary>
		/// Tilgungsdarlehen
		/// </summary>
		Tilgung = 2,
		/// <summary>
		/// Annuitätendarlehen
		/// </summary>
		Annuitaet = 4,
		/// <summary>
		/// endfällige Darlehen
		/// </summary>
		endfaellig = 8,
		/// <summary>
		/// manuelle Eingabe des Tilgungsplans
		/// </summary>
		manuell = 16,
		/// <summary>
		/// sonstige Anleihen
		/// </summary>
		anleihe = 32,
		/// <summary>
		/// Mezzanine-Darlehen
		/// </summary>
		mezzanine = 64,
		/// <summary>
		/// ABS-Darlehen
		/// </summary>
		abs = 128,
		/// <summary>
		/// Annuitätendarlehen Verrechung
		/// </summary>
		AnnuitaetEnde = 256,//Verrechung erstes Rückzahlungsjahr auf letzte Rate
		/// <summary>
		/// alle Kreditarten
		/// </summary>
		AlleKredite = Kontokorrent | Tilgung | Annuitaet | endfaellig | manuell | anleihe | mezzanine | abs | AnnuitaetEnde
	}
}
