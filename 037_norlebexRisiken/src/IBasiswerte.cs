namespace norlebex.Risiken
{
	/// <summary>
	/// Supplies one base value per period.
	/// </summary>
	public interface IBasiswerte
	{
		/// <summary>
		/// Gibt den Basiswert für ein Jahr zurück.
		/// </summary>
		double GetBaseValue(int period);
	}
}
