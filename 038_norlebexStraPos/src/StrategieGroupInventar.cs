using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.StraPos
{
	/// <summary>
	/// Beschreibt die Dimensionen einer betrachteten Strategie
	/// </summary>
	public class StrategieGroupInventar
	{
		/// <summary>
		/// Die einzelnen Dimensionen, die die Strategie beschreibt
		/// </summary>
		protected List<StrategieDimension> m_dimensionen;

		public string name { get; set; }
		public string comment { get; set; }

		public delegate void RiskDeleteEventHandler(StrategieDimension strat);
		public delegate void RiskInsertEventHandler(StrategieDimension strat);
		public event RiskDeleteEventHandler RiskDelete;
		public event RiskInsertEventHandler RiskInsert;

		[System.Xml.Serialization.XmlElement("Strategiedimension")]
		public StrategieDimension[] dimensionen
		{
			set
			{
				// The setter replaces the whole list. A null array leaves the list empty instead
				// of failing, which XML deserialization depends on.
				m_dimensionen.Clear();
				if (value != null)
					m_dimensionen.AddRange(value);
			}
			get
			{
				return m_dimensionen.ToArray();
			}
		}

		/// <summary>
		/// Indexer für die Dimensionen einer Strategie
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public StrategieDimension this[string name]
		{
			get
			{
				// Matches nr with ordinal, case-sensitive equality. The first match wins, and null
				// is returned when nothing matches.
				return m_dimensionen.FirstOrDefault(d => d.nr == name);
			}
		}

		public StrategieGroupInventar()
		{
			m_dimensionen = new List<StrategieDimension>();
		}

		/// <summary>
		/// Initialisiert die Instanz aus der statischen Definition auf der Datenbank
		/// </summary>
		/// <param name="Def"></param>
		public StrategieGroupInventar(StrategieGruppe Def)
		{
			// die von der Vorlage fest vorgegebenen "optionalen" Dimensionen werden nicht
			// in die Instanz übertragen. Die Instanz soll nur die wirklich verwendeten Dimensionen erhalten.
			m_dimensionen = Def.dimensionen.Where(kd => !kd.opt).Select(kd => new StrategieDimension(kd)).ToList();
			name = Def.sign;
		}

		/// <summary>
		/// fügt eine Dimension hinzu.
		/// </summary>
		/// <param name="strat"></param>
		public void Add(StrategieDimension strat)
		{
			// RiskInsert fires only after the dimension is already in the list.
			m_dimensionen.Add(strat);
			if (RiskInsert != null)
				RiskInsert(strat);
		}

		/// <summary>
		/// verwaltet die Löschung einer Strategie
		/// </summary>
		/// <param name="strat"></param>
		public bool Delete(StrategieDimension strat)
		{
			// The dimension is removed before RiskDelete fires, so subscribers that rebuild from the
			// list no longer show it. A dimension that is not contained raises no event.
			if (m_dimensionen.Contains(strat))
			{
				m_dimensionen.Remove(strat);
				if (RiskDelete != null)
					RiskDelete(strat);
				return true;
			}
			return false;
		}
	}
}
