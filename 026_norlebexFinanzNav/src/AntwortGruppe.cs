/*
 * Holds the answers for one question group in a form XmlSerializer can read and write. Building
 * from a FrageGruppe seeds one unset answer (-1) per question. AddAntwort replaces the answer with
 * the same number or appends a new one, and IsFull checks that every answer is set. The antworten
 * property is the serialized view: it copies the inner list out and replaces its contents on set.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Linq;

// using Evdavik.Presentation;
using Evdavik.Properties;
using Microsoft.VisualBasic;

using norlebex.FinanzNav.definition;

namespace norlebex.FinanzNav
{
	[XmlType("SFAntwortGruppe")]
	public class AntwortGruppe
	{
		/// <summary>
		/// XmlSerializer needs this parameterless constructor; it starts with an empty list that
		/// the antworten setter fills.
		/// </summary>
		public AntwortGruppe() : base()
		{
			this.m_antworten = new List<antwort>();
		}
		public AntwortGruppe(FrageGruppe p) : base()
		{
			nr            = p.nr;
			m_antworten   = new List<antwort>(p.fragen.Length);

			for (int i = 0; i < p.fragen.Length; i++)
				m_antworten.Add(new antwort(p.fragen[i].nr, -1));
		}
		/// <summary>
		/// Only the first answer with a matching number is replaced before returning; any later
		/// duplicates stay as they are.
		/// </summary>
		public void AddAntwort(antwort a)
		{
			for (int i = 0; i < m_antworten.Count; i++)
			{
				if (m_antworten[i].nr != a.nr)
					continue;
				m_antworten[i]   = a;
				return;
			}
			this.m_antworten.Add(a);
		}
		public void AddAntworten(antwort[] a)
		{
			foreach (antwort a1 in a)
				AddAntwort(a1);
		}


		public bool IsFull()
		{
			// An empty group returns false, so a group with no answers never counts as full.
			if (( Information.IsNothing(antworten) || antworten.Length == 0 ))
				return false;

			bool full = true;
			foreach (antwort an in antworten)
				full &= !an.IsEmpty();

			return full;
		}
		protected List<antwort> m_antworten;
		[XmlAttribute]
		public string nr;
		[XmlElement("antwort")]
		public antwort[] antworten
		{
			get
			{
				return m_antworten.ToArray();
			}
			set
			{
				m_antworten.Clear();
				if (value != null)
					m_antworten.AddRange(value);
			}
		}

		/// <summary>
		/// Get returns the first answer with that number or null. Set overwrites every matching
		/// entry and adds nothing when none matches.
		/// </summary>
		public antwort this[string nr]
		{
			get
			{
				for (int i = 0; i < antworten.Length; i++)
					if (antworten[i].nr == nr)
						return antworten[i];
				return null;
			}
			set
			{
				for (int i = 0; i < m_antworten.Count; i++)
					if (m_antworten[i].nr == nr)
						m_antworten[i]   = value;
			}
		}
	}
}
