/*
 * Holds an ordered list of ZoomArea objects that serializes as repeated Area elements. Callers can
 * read the names, append areas, and reorder or prune the list by a given sequence of names.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Evdavik.Commands
{
	/// <summary>
	/// List of named areas.
	/// </summary>
	public class NamedAreas
	{
		protected List<ZoomArea> m_namedAreas;

		public NamedAreas()
		{
			m_namedAreas = new List<ZoomArea>();
		}

		[XmlElement("Area")]
		public ZoomArea[] Areas
		{
			get
			{
				return m_namedAreas.ToArray();
			}
			set
			{
				m_namedAreas.Clear();
				if (value != null)
					m_namedAreas.AddRange(value);
			}
		}

		public string[] Names
		{
			get
			{
				string[] names = new string[m_namedAreas.Count];
				for (int i=0; i<m_namedAreas.Count; i++)
					names[i] = m_namedAreas[i].Name;
				return names;
			}
		}


		public void Add(ZoomArea area)
		{
			m_namedAreas.Add(area);
		}

		/// <summary>
		/// Rebuilds the list in the order of names, matching names while ignoring case. Areas whose
		/// names are absent are dropped, and names that match nothing are skipped. For example,
		/// areas A, B, C with names {c, a} give C, A.
		/// </summary>
		public void SortAndDelete(string[] names)
		{
			List<ZoomArea> sortedList = new List<ZoomArea>();
			for (int i=0; i<names.Length; i++)
			{
				for (int j=0; j<m_namedAreas.Count; j++)
				{
					if (string.Equals(m_namedAreas[j].Name, names[i], System.StringComparison.OrdinalIgnoreCase))
					{
						sortedList.Add(m_namedAreas[j]);
						m_namedAreas.RemoveAt(j);
						break;
					}
				}
			}
			m_namedAreas = sortedList;
		}
	}
}
