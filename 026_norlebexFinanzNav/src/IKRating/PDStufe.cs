namespace norlebex.FinanzNav.IKRating {

	/// <summary>
	/// PDStufe
	/// </summary>
	public class PDStufe {

		/// <summary>
		/// Minimum
		/// </summary>
		public double Minimum;

		/// <summary>
		/// PDAbsolut
		/// </summary>
		public double PDAbsolut;

		/// <summary>
		/// stufe
		/// </summary>
		public string stufe;
	}
}
