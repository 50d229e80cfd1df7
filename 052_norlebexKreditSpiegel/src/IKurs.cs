using System.Windows.Forms;
using Evdavik;
// using Evdavik.Instruments;
using norlebex.uprofil;
// (unused) using TD = Evdavik.HashTableOfDouble;


namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Kurs-Interface
	/// </summary>
	public interface IKurs
	{
		/// <summary>
		/// Gibt den von Euro gewandelten Betrag zurück.
		/// </summary>
		double ConvertFromEUR(double amount, int year);

		/// <summary>
		/// Gibt den in Euro gewandelten Betrag zurück.
		/// </summary>
		double ConvertToEUR(double amount, int year);

		/// <summary>
		/// Gibt eine ID\Name der Währung zurück.
		/// </summary>
		string ToString();
	}
}
