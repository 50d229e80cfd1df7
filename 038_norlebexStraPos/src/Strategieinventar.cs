/*
 * Holds the strategy dimensions actually in use, grouped like the catalogue, together with named
 * sub-inventories and default measure values. groups() adds any missing groups from a catalogue by
 * position. The query members flatten the dimensions of all groups, and Quoten adds the active
 * named measures of every dimension onto the defaults.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.StraPos
{
	/// <summary>
	/// kapselt alle strategischen Dimensionen in einem Strategieinventar
	/// </summary>
	public class Strategieinventar
	{
		/// <summary>
		/// gruppenweise zusammengefasste Strategiedimensionen
		/// </summary>
		protected readonly List<StrategieGroupInventar> m_groups;
		
		/// <summary>
		/// Named sub-inventories; this stays null until the indexer or the more setter creates it.
		/// </summary>
		protected List<Strategieinventar> m_more;

		[System.Xml.Serialization.XmlAttribute]
		public string Name { get; set; }

		[System.Xml.Serialization.XmlElement("Strategiegruppen")]
		public StrategieGroupInventar[] _groups_
		{
			get
			{
				return m_groups.ToArray();
			}
			set
			{
				// The setter replaces the contents rather than the list, because m_groups is
				// readonly; a null value leaves the list empty.
				m_groups.Clear();
				if (value != null)
					m_groups.AddRange(value);
			}
		}

		// erstellt eine Instanz gruppenweise
		public StrategieGroupInventar[] groups(Strategien strat)
		{
			// Groups are matched to the catalogue by position. With 2 groups held and a catalogue
			// of 5, entries 2, 3 and 4 are created from katalog[2] to katalog[4]. Existing groups
			// are neither checked nor removed, so any groups beyond the catalogue's length stay in
			// place.
			while (m_groups.Count < strat.katalog.Length)
			{
				m_groups.Add(new StrategieGroupInventar(strat.katalog[m_groups.Count]));
			}
			return m_groups.ToArray();
		}

		/// <summary>
		/// Standardwerte für Bewertungen
		/// </summary>
		protected Massnahme m_standard;
		public Massnahme standard
		{
			get
			{
				// The default is created on first read with active set, so the getter never
				// returns null.
				if (m_standard == null)
				{
					m_standard = new Massnahme()
					{
						active = true,
					};
				}
				return m_standard;
			}
			set
			{
				m_standard = value;
			}
		}

		/// <summary>
		/// Indizierung auf benannte Unterinventare
		/// </summary>
		[System.Xml.Serialization.XmlElement("Inventar")]
		public Strategieinventar[] more
		{
			get
			{
				// Returns null rather than an empty array when no sub-inventory exists, so the
				// serializer writes no Inventar element.
				return m_more?.ToArray();
			}
			set
			{
				m_more = value != null ? value.ToList() : null;
			}
		}

		public Strategieinventar this[string key]
		{
			get
			{
				// leerer Schlüssel oder der Katalog selbst, gibt das Top-Level Inventar zurück
				if (string.IsNullOrEmpty(key) || string.Equals(key, "NORLEBEX.Strategien", StringComparison.OrdinalIgnoreCase))
					return this;

				// An unknown key creates and stores a new sub-inventory, so a read through the
				// indexer can change this instance; names match case-insensitively.
				if (m_more == null)
					m_more = new List<Strategieinventar>();

				Strategieinventar si = m_more.FirstOrDefault(x => string.Equals(x.Name, key, StringComparison.OrdinalIgnoreCase));
				if (si == null)
				{
					si = new Strategieinventar() { Name = key };
					m_more.Add(si);
				}
				return si;
			}
		}


		/// <summary>
		/// Instanziert die Klasse
		/// </summary>
		public Strategieinventar()
		{
			m_groups = new List<StrategieGroupInventar>();
		}

		public void AddGroup(StrategieGroupInventar g)
		{
			m_groups.Add(g);
		}

		/// <summary>
		/// sucht eine Dimension mit einem Standardschlüssel
		/// </summary>
		/// <param name="identifier"></param>
		/// <returns>null falls nicht gefunden</returns>
		public StrategieDimension dimension(string identifier)
		{
			// Searches the groups in list order and returns the first dimension whose nr matches
			// exactly (case-sensitive).
			return m_groups.SelectMany(g => g.dimensionen).FirstOrDefault(d => d.nr == identifier);
		}

		public StrategieGroupInventar FindGroup(string sign)
		{
			return m_groups.FirstOrDefault(g => g.name == sign);
		}

		public void Quoten(ref Massnahme result)
		{
			// Standardwerte einsetzen
			if (!standard.active)
			{
				// When the defaults are inactive, the totals start from zero instead of the
				// standard values.
				result.umsatzquote = 0f;
				result.materialkostenquote = 0f;
				result.personalkostenquote = 0f;
				result.sonstigekostenquote = 0f;
				result.capitalemployedquote = 0f;
				result.eigenkapitalaenderung = 0f;
				result.Einfuehrungskosten = 0f;
				result.Angefallenekosten = 0f;
			}
			else
			{
				result.umsatzquote = standard.umsatzquote;
				result.materialkostenquote = standard.materialkostenquote;
				result.personalkostenquote = standard.personalkostenquote;
				result.sonstigekostenquote = standard.sonstigekostenquote;
				result.capitalemployedquote = standard.capitalemployedquote;
				result.eigenkapitalaenderung = standard.eigenkapitalaenderung;
				result.Einfuehrungskosten = standard.Einfuehrungskosten;
				result.Angefallenekosten = standard.Angefallenekosten;
			}
			foreach (StrategieGroupInventar grp in m_groups)
				foreach (StrategieDimension str in grp.dimensionen)
				{
					// Only active measures with a non-empty name are added, so a blank row
					// contributes nothing; a null list is skipped.
					if (str.massnahmen.list != null)
						foreach (Massnahme m in str.massnahmen.list)
						{
							if (m.active && !string.IsNullOrEmpty(m._bezeichnung))
							{
								result.umsatzquote += m.umsatzquote;
								result.materialkostenquote += m.materialkostenquote;
								result.personalkostenquote += m.personalkostenquote;
								result.sonstigekostenquote += m.sonstigekostenquote;
								result.capitalemployedquote += m.capitalemployedquote;
								result.eigenkapitalaenderung += m.eigenkapitalaenderung;
								result.Einfuehrungskosten += m.Einfuehrungskosten;
								result.Angefallenekosten += m.Angefallenekosten;
							}
						}
				}
		}
		/// <summary>
		/// ermittelt die Strategie-Dimensionen
		/// </summary>
		public IEnumerable<StrategieDimension> Strategien
		{
			get
			{
				// The query is deferred, so each enumeration reads the current groups and shows
				// changes made after the property was read.
				return m_groups.SelectMany(x => x.dimensionen);
			}
		}

		/// <summary>
		/// Liste der Strategien mit einer Kennzahl
		/// </summary>
		public IEnumerable<StrategieDimension> StrategienMitKennzahl
		{
			get
			{
				return m_groups.SelectMany(g => g.dimensionen, (g, d) => new { g, d }).Where(c => !string.IsNullOrEmpty(c.d.strategischekennzahl)).Select(c => c.d);
			}
		}

		/// <summary>
		/// liefert die Strategie die mit dem übergebenen Identifier verknüpft ist
		/// </summary>
		public StrategieDimension StrategieVonKennzahl(string kz)
		{
			return m_groups.SelectMany(g => g.dimensionen).FirstOrDefault(d => string.Equals(d.strategischekennzahl, kz, System.StringComparison.OrdinalIgnoreCase));
		}
	}
}
