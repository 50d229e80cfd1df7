namespace norlebex.FinanzNav.IKRating {
	using System.Xml.Serialization;

	/// <summary>
	/// Branche
	/// </summary>
	public class Branche {

		/// <summary>
		/// anpassung
		/// </summary>
		public double anpassung;

		/// <summary>
		/// id
		/// </summary>
		[XmlAttribute]
		public string id;

		/// <summary>
		/// label
		/// </summary>
		public string label;
	}

}
