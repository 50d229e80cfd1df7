using System;
using System.Collections.Generic;
using Evdavik.Formatting;

namespace teldarel.common
{
  /// <summary>
  /// Says which format item plays which role ("currency", "percent", ...) in a NumberFormatCluster.
  /// </summary>
  public class FormatMatch
  {
    readonly Dictionary<string, string> m_map = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    public void AddMatch(string role, string itemname) => m_map[role] = itemname;
    /// <summary>The item name for the role, or null when the role is not matched.</summary>
    public virtual string Match(string role) => m_map.TryGetValue(role, out string res) ? res : null;
  }

  /// <summary>Every role is played by the item of the same name.</summary>
  public class DirectFormatMatch : FormatMatch
  {
    public override string Match(string role) => base.Match(role) ?? role;
  }

  /// <summary>
  /// A set of number formats with roles: this["percent"] is the item the match gives for that role; Default is the "currency" role.
  /// </summary>
  public class NumberFormatCluster : INumberFormatCluster
  {
    readonly Dictionary<string, currency> m_items = new Dictionary<string, currency>(StringComparer.OrdinalIgnoreCase);
    readonly FormatMatch m_match;

    public NumberFormatCluster(IEnumerable<currency> items, FormatMatch match)
    {
      foreach (currency c in items) m_items[c.name] = c;
      m_match = match ?? new DirectFormatMatch();
    }

    /// <summary>Unknown roles give null.</summary>
    public INumberConvertible<double> this[string name]
    {
      get
      {
        string item = m_match.Match(name);
        return item != null && m_items.TryGetValue(item, out currency c) ? c : null;
      }
    }
    public INumberConvertible<double> Default => this["currency"];
  }

  /// <summary>
  /// Formats numbers with the program's number formats: format string "c" (or "currency") uses NumberFormats.currency,
  /// "p"/"percent" NumberFormats.percent, any other name the format of that name; other values are formatted as usual.
  /// </summary>
  public class NumberFormatter : IFormatProvider, ICustomFormatter
  {
    public NumberFormatter(NumberFormats formats) { NumberFormats = formats; }
    public NumberFormats NumberFormats { get; }

    public object GetFormat(Type formatType) => formatType == typeof(ICustomFormatter) ? this : null;

    currency Find(string format)
    {
      if (string.IsNullOrEmpty(format)) return null;
      string name = format == "c" || format == "C" ? "currency" : format == "p" || format == "P" ? "percent" : format;
      foreach (currency c in NumberFormats.Formats)
        if (string.Equals(c.name, name, StringComparison.OrdinalIgnoreCase)) return c;
      return null;
    }

    public string Format(string format, object arg, IFormatProvider formatProvider)
    {
      currency c = Find(format);
      if (c != null && arg is IConvertible && !(arg is string) && !(arg is bool))
        return c.Format(Convert.ToDouble(arg));
      if (arg is IFormattable f) return f.ToString(format, System.Globalization.CultureInfo.CurrentCulture);
      return arg?.ToString() ?? string.Empty;
    }
  }
}
