/*
 * Keeps an ordered list of name strings, serializes it to XML as repeated Name elements and
 * announces names added through add.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;


namespace teldarel.common
{
  public class Mitarbeiter
  {
    [XmlIgnore]
    private readonly List<string> names;

    [XmlElement("Name")]
    public string[] NameList
    {
      get
      {
        return this.names.ToArray();
      }
      set
      {
        names.Clear();
        if (value != null)
          names.AddRange(from s in value where (s != "") select s);
      }
    }

    public event AddNameEventHandler AddName; 

    public delegate void AddNameEventHandler(string name);
    public Mitarbeiter()
    {
      names = new List<string>();
    }

    /// <summary>
    /// Trims the name and ignores it if it is empty or already present (case-sensitive). AddName is
    /// raised only when a name is actually added.
    /// </summary>
    public void add(string name)
    {
      name = name.Trim();
      if (name != string.Empty)
      {
        if (!names.Contains(name))
        {
          names.Add(name);
          AddName?.Invoke(name);
        }
      }
    }

    /// <summary>
    /// InsertAt and RemoveAt work on the list directly: no trimming, no duplicate check and no
    /// event. An index out of range throws ArgumentOutOfRangeException.
    /// </summary>
    public void InsertAt(int index, string name)
    {
      names.Insert(index, name);
    }

    public void RemoveAll()
    {
      names?.Clear();
    }

    public void RemoveAt(int index)
    {
      names.RemoveAt(index);
    }
  }
}
