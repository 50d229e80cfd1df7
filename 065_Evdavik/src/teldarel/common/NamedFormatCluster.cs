/*
 * Lookup from name to format, built once from currency instances or from key/value pairs. Names
 * are matched ignoring case, and a later entry with the same name replaces an earlier one.
 */
using System;
using System.Collections.Generic;
using Evdavik.Formatting;

namespace teldarel.common
{
  public class NamedFormatCluster
    : INumberFormatCluster
  {
    /// <summary>
    /// Each format is keyed by its name at construction time, so renaming a currency afterwards
    /// does not change its key.
    /// </summary>
    public NamedFormatCluster(IEnumerable<currency> formats)
    {
      m_map = new Dictionary<string, INumberConvertible<double>>(StringComparer.OrdinalIgnoreCase);
      foreach (currency item in formats)
      {
        m_map[item.name] = item;
      }
    }
    public NamedFormatCluster(IEnumerable<KeyValuePair<string, INumberConvertible<double>>> formats)
    {
      m_map = new Dictionary<string, INumberConvertible<double>>(StringComparer.OrdinalIgnoreCase);
      foreach (var item in formats)
      {
        m_map[item.Key] = item.Value;
      }
    }

    public INumberConvertible<double> this[string name]
    {
      get 
      {
        INumberConvertible<double> res;
        // An unknown name returns null instead of throwing; a null name throws
        // ArgumentNullException from the dictionary.
        if (m_map.TryGetValue(name, out res))
          return res; 
        return null; 
      }
    }
    public INumberConvertible<double> Default
    {
      get
      {
        INumberConvertible<double> res;
        // Default is the entry registered under "currency", the name every new currency instance
        // starts with, or null if there is none.
        if (m_map.TryGetValue("currency", out res))
          return res; 
        return null; 
      }
    }

    readonly Dictionary<string, INumberConvertible<double>> m_map;
  }
}
