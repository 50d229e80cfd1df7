/*
 * An ordered, XML-serialised list of stages. Its index-based add, delete, insert, replace and
 * access operations pass straight to the List, so an index out of range throws
 * ArgumentOutOfRangeException.
 */
namespace teldarel.data
{
	using System.Collections.Generic;
	using System.Linq;
	using System.Xml.Serialization;

	public class Wertschoepfungskette
	{
		[XmlElement ("Wertschoepfungsstufe")]
		public List<Wertschoepfungsstufe> m_list;

		public Wertschoepfungskette()
		{
			m_list = new List<Wertschoepfungsstufe>();
		}

		public Wertschoepfungskette(WKette W)
		{
			// Creates one stage for each entry of W.stufen, with both numeric arguments set to 0.
			m_list = W.stufen.Select((s) => new Wertschoepfungsstufe(s, 0, 0)).ToList();
		}

		public void Add(Wertschoepfungsstufe newitem)
		{
			m_list.Add(newitem);
		}

		// Daten LÖSCHEN
		public void Delete(int index)
		{
			m_list.RemoveAt(index);
		}

		/// <summary>Inserts an empty stage at index.</summary>
		public void InsertAt(int index) { m_list.Insert(index, new Wertschoepfungsstufe()); }

		private int Find(Wertschoepfungsstufe j)
		{
			return m_list.IndexOf(j);
		}

		public void ReplaceAll(Wertschoepfungsstufe[] stufen)
		{
			// Clears before adding, so a null array throws after the list is already empty.
			m_list.Clear();
			m_list.AddRange(stufen);
		}

		[XmlIgnore]
		public Wertschoepfungsstufe this[int index] // stufenliste[index]
		{
			get { return m_list[index]; }
			set { m_list[index] = value; }
		}

		public int Length
		{
			get { return m_list.Count; }
		}
	}
}
