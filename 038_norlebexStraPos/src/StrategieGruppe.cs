using System.Xml.Serialization;

namespace norlebex.StraPos
{
	/// <summary>
	/// beschreibt die Dimensionen einer Strategie
	/// </summary>
	public class StrategieGruppe
	{

		/// <summary>
		/// auf das Statement anzuwendende Kürzel
		/// </summary>
		public string sign { get; set; }

		/// <summary>
		/// Bezeichnung der Strategiegruppe
		/// </summary>
		public string bezeichnung { get; set; }

		/// <summary>
		/// Auflistung der Dimensionen
		/// </summary>
		[XmlElement("strategiedimension")]
		public KatalogDimension[] dimensionen { get; set; }

		/// <summary>
		/// Die Perspektive in der diese Dimension anzusiedeln ist
		/// </summary>
		public string perspektive
		{
			// das ist so implementiert, um die ursprüngliche XML-Schnittstelle nicht zu verändern.
			// Andere Änderungen, die das sowieso tuen benötigen, können dann dieses Feld in der
			// Struktur auch ersetzen.
			get;
			set;
		}

		/// <summary>
		/// prüft ob ein Kürzel dieser Strategiegruppe zugehört
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public bool IsMemberOfGroup(string key)
		{
			// A key shorter than the sign cannot start with it, and this check also keeps
			// Substring from throwing. Example: sign "AB" matches "ab12" ignoring case, but not
			// "A".
			if (key.Length < this.sign.Length)
				return false;
			return string.Equals(key.Substring(0, this.sign.Length), this.sign, System.StringComparison.OrdinalIgnoreCase);
		}

    }
}
