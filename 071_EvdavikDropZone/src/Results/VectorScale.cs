namespace Evdavik.DropZone.Results
{
	/// <summary>
	/// Struktur zur Umrechnung von Indizes in Wertebereiche
	/// </summary>
	[System.Serializable]
	public struct VectorScale
	{
		readonly double bc;
		readonly double StepWidth;
		double Min { get { return bc; } }
		/// <summary>
		/// erzeuge Skalenstruktur
		/// </summary>
		public VectorScale(double min, double max, int steps)
		{
			bc = min; //minimal-wert
			// A min equal to max gives a width of zero; ValueToIndex then divides by zero.
			StepWidth = (max - min) / steps;
		}

		public double IndexToValue(int Index)
		{
			return Min + Index * StepWidth;
		}
		public double ValueToIndex(double value)
		{
			return (value - Min) / StepWidth;
		}
	}
}
