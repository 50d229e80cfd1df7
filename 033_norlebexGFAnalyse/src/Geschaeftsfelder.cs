/*
 * Keeps the ordered list of business fields and hands each new entry a running index from
 * nextindex. XML (de)serialisation goes through the _items array, while the indexer, Length,
 * Delete and InsertAt work on the list directly.
 */
using System;
using System.Collections.Generic;
using Evdavik;
using Evdavik.Services;

namespace norlebex.GFAnalyse
{
  public class Geschaeftsfelder
  {
    protected readonly List<SGF> m_items;

    [System.Xml.Serialization.XmlElement("SGF")]
    public SGF[] _items
    {
      get
      {
        return m_items.ToArray();
      }
      set
      {
        // A null array leaves the list empty and skips numbering.
        m_items.Clear();
        if (value != null)
          m_items.AddRange(value);
        else
          return;
        int l = m_items.Count;
        // Entries with a positive index keep it; for each entry at zero or below, the next
        // nextindex value is written through _items and nextindex advances.
        for (int i = 0; i < l; i++)
          if (m_items[i].index <= 0)
            _items[i].index = nextindex++;
      }
    }

    [System.Xml.Serialization.XmlIgnore()]
    public SGF this[int index]
    {
      get { return m_items[index]; }
      set { m_items[index] = value; }
    }

    [System.Xml.Serialization.XmlIgnore()]
    public int Length
    {
      get { return m_items.Count; }
    }

    public int nextindex { get; set; }

    public Geschaeftsfelder() {
      m_items = new List<SGF>();
      nextindex = 1;
			var tr = Central.Instance.Translator();
			// A new list never starts empty: it holds one translated default field, which takes
			// index 1 and leaves nextindex at 2.
			SGF s = new SGF(tr["VC.Geschäftsfeld1"], 0, 0, 0, 0, 0, 0) { index = nextindex++ };
      m_items.Add(s);
    }

    public void Delete(int index) {
      m_items.RemoveAt(index);
    }

    private int Find(SGF j) {
      return m_items.IndexOf(j);
    }

    public void InsertAt(int index) {
      // Indexes are never reused, because Delete does not lower nextindex.
      SGF s = new SGF() { index = nextindex++ };
      m_items.Insert(index, s);
    }
  }
}
