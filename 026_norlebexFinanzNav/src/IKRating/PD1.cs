namespace norlebex.FinanzNav.IKRating {

	/// <summary>
	/// PD1
	/// </summary>
	public class PD1 {

		/// <summary>
		/// grenze
		/// </summary>
		public double grenze;

		/// <summary>
		/// konstante1
		/// </summary>
		public double konstante1;

		/// <summary>
		/// konstante2
		/// </summary>
		public double konstante2;

		/// <summary>
		/// multiplikator1
		/// </summary>
		public double multiplikator1;

		/// <summary>
		/// multiplikator2
		/// </summary>
		public double multiplikator2;
	}
}
