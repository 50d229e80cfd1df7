using System.Linq;
using System.Xml.Serialization;

namespace norlebex.StraPos
{
	/// <summary>
	/// kapselt die Dimensionengruppen
	/// </summary>
	[XmlRootAttribute("strategien", IsNullable = true)]
	public class Strategien
	{
		/// <summary>
		/// sucht im definierten XML die Definition der Strategiedimension mit dem Identifier
		/// </summary>
		/// <param name="key">der Identifier welcher die definition dieser Strategie erhalten soll</param>
		public KatalogDimension Dimension(string key)
		{
			// The group is found by key prefix, then the dimension by exact nr within it. Null is
			// returned if either is missing.
			StrategieGruppe grp = Gruppe(key);
			if (grp == null)
				return null;

			return grp.dimensionen.FirstOrDefault(g => g.nr == key);
		}

		/// <summary>
		/// liefert bezogen auf aus dem Statement aufgelöste Dimension den Kategorie-Namen
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public string Kategorie(string key)
		{
			// An unknown key yields an empty string, never null.
			return Gruppe(key)?.bezeichnung ?? string.Empty;
		}

		public string Perspektive(string key)
		{
			return Gruppe(key)?.perspektive ?? string.Empty;
		}		

		public StrategieGruppe Gruppe(string key)
		{
			// The first group whose sign prefixes the key wins, so catalogue order decides between
			// overlapping signs.
			return katalog.FirstOrDefault(x => x.IsMemberOfGroup(key));
		}
		
		/// <summary>
		/// Strategische und Risikogruppenklassen
		/// </summary>
		[XmlElement("strategiegruppe")]
		public StrategieGruppe[] katalog;
    }
}
