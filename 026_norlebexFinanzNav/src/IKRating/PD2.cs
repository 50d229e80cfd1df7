namespace norlebex.FinanzNav.IKRating {

	/// <summary>
	/// PD2
	/// </summary>
	public class PD2 {

		/// <summary>
		/// grenze
		/// </summary>
		public double grenze;

		/// <summary>
		/// konstante
		/// </summary>
		public double konstante;
	}
}
