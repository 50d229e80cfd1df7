/*
 * Turns doubles into display strings through currency formats. NumberFormats keeps currency
 * instances by case-insensitive name and re-raises their change events. The two provider classes
 * plug a NumberFormats into string.Format and pick its currency, percent or unitless entry by
 * specifier. INumberFormatCluster is the lookup contract behind GenericFormatCluster and
 * NamedFormatCluster. The static numberformat helpers round to significant digits, handle infinity
 * and NaN, and format by style, using fixed templates for percent and unitless.
 */
using System;
using System.Collections.Generic;

using System.ComponentModel;

using System.Xml.Serialization;

using System.Globalization;
using System.Threading;

using Evdavik.Formatting;

namespace teldarel.common
{
  public class NumberFormatProvider : ICustomFormatter, IFormatProvider
  {
    internal readonly NumberFormats nf;
    public NumberFormatProvider(NumberFormats nf)
    {
      this.nf = nf;
    }
    /// <summary>
    /// The argument must be a boxed double. A null specifier falls through to plain current-culture
    /// text; "P"/"p" picks percent, "U"/"u" picks unitless, and "cur", "a" or any other non-null
    /// specifier picks currency, e.g. "{0:x}" formats as currency.
    /// </summary>
    public string Format(string format1, Object argd, IFormatProvider formatProvider)
    {
      double dd = (double)argd;
      switch (format1)
      {
        default:
          if (format1 == null)
            break;
          return nf.currency.Format(dd);
        case "P": case "p":
          return nf.percent.Format(dd);
        case "U": case "u":
          return nf.unitless.Format(dd);
        case "cur": case "a":
          return nf.currency.Format(dd);
        case "Unit":
          switch (dd.ToString())
          {
            case "C":
              return nf.currency.exponenttext + nf.currency.text;
            case "P":
              return nf.percent.exponenttext + nf.percent.text;
            case "U":
              return nf.unitless.exponenttext + nf.unitless.text;
            default:
              return dd.ToString();
          }
      }

      return string.Format("{0}", dd);
    }

    /// <summary>
    /// Matches ICustomFormatter by type name and returns null for any other service.
    /// </summary>
    public Object GetFormat(Type service)
    {
      if (service.ToString().Equals(typeof(ICustomFormatter).ToString()))
        return this;
      else
        return null;
    }

    public NumberFormats NumberFormats
    {
      get { return nf; }
    }
  }

  public class NumberFormatProviderWithoutUnit : ICustomFormatter, IFormatProvider
  {
    internal readonly NumberFormats nf;

    public NumberFormatProviderWithoutUnit(NumberFormats nf)
    {
      this.nf = nf;
    }

    /// <summary>
    /// Same dispatch as NumberFormatProvider.Format.
    /// </summary>
    public string Format(string format1, Object argd, IFormatProvider formatProvider)
    {
      double dd = (double)argd;
      switch (format1)
      {
        default:
          if (format1 == null)
            break;
          return nf.currency.Format(dd);
        case "P":
        case "p":
          return nf.percent.Format(dd);
        case "U":
        case "u":
          return nf.unitless.Format(dd);
        case "cur":
        case "a":
          return nf.currency.Format(dd);
        case "Unit":
          switch (dd.ToString())
          {
            case "C":
              return nf.currency.exponenttext + nf.currency.text;
            case "P":
              return nf.percent.exponenttext + nf.percent.text;
            case "U":
              return nf.unitless.exponenttext + nf.unitless.text;
            default:
              return dd.ToString();
          }
      }

      return string.Format("{0}", dd);
    }

    public Object GetFormat(Type service)
    {
      if (service.ToString().Equals(typeof(ICustomFormatter).ToString()))
        return this;
      else
        return null;
    }

    public NumberFormats NumberFormats
    {
      get { return nf; }
    }
  }

  /// <summary>
  /// Store of formats keyed by name. Its PropertyChanged passes on each member's event arguments,
  /// with this collection as sender.
  /// </summary>
  public class NumberFormats
    : INotifyPropertyChanged
  {
    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// Each stored format is subscribed to OnFormatChanged, and unsubscribed when it is replaced or
    /// cleared.
    /// </summary>
    readonly Dictionary<String, currency> dict;
    readonly Dictionary<String, String> m_labels;
    public NumberFormats()
    {
      dict = new Dictionary<string, currency>(StringComparer.OrdinalIgnoreCase);
      m_labels = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    }

    /// <summary>
    /// Keyed by the name at the time of adding, so a later rename does not move the entry.
    /// Replacing a name first unsubscribes the old instance, so it stops raising events here.
    /// </summary>
    public void Add(currency format)
    {
      if (dict.ContainsKey(format.name))
        dict[format.name].PropertyChanged -= OnFormatChanged;
      dict[format.name] = format;
      format.PropertyChanged += OnFormatChanged;
    }

    /// <summary>
    /// Falls back to the key itself when no label is set, e.g. GetLabel("percent") returns
    /// "percent".
    /// </summary>
    public string GetLabel(string key)
    {
      String res = null;
      if (m_labels.TryGetValue(key, out res))
        return res;
      return key;
    }

    protected void OnFormatChanged(Object sender, PropertyChangedEventArgs args)
    {
      PropertyChanged?.Invoke(this, args);
    }

    /// <summary>
    /// These shortcuts index the dictionary directly and throw KeyNotFoundException when the name
    /// is missing.
    /// </summary>
    [XmlIgnore]
    public currency currency
    {
      get { return dict["currency"]; }
    }
    /// <summary>
    /// The only member XmlSerializer writes. The getter returns a copy in dictionary order; the
    /// setter unsubscribes and drops every entry, then adds the new ones. A duplicate name
    /// (ignoring case) throws ArgumentException, with the entries before it already added.
    /// </summary>
    public currency[] Formats
    {
      get
      {
        return (new List<currency>(dict.Values)).ToArray();
      }
      set
      {
        foreach (currency item in dict.Values)
        {
          item.PropertyChanged -= OnFormatChanged;
        }
        dict.Clear();
        if (value != null)
          foreach (currency item in value)
          {
            dict.Add(item.name, item);
            item.PropertyChanged += OnFormatChanged;
          }
      }
    }
    /// <summary>
    /// Throws KeyNotFoundException for an unknown name.
    /// </summary>
    public currency this[String key]
    {
      get { return dict[key]; }
    }
    /// <summary>
    /// Live dictionary that is not serialized; callers fill it directly.
    /// </summary>
    [XmlIgnore]
    public Dictionary<String, String> Labels
    {
      get { return m_labels; }
    }

    [XmlIgnore]
    public currency percent
    {
      get { return dict["percent"]; }
    }
    [XmlIgnore]
    public currency unitless
    {
      get { return dict["unitless"]; }
    }
  }

  /// <summary>
  /// Lookup of number formats by name plus one default. NamedFormatCluster returns null for unknown
  /// names, while GenericFormatCluster returns its single format for any name.
  /// </summary>
  public interface INumberFormatCluster
  {

    INumberConvertible<double> this[string name] { get; }
    INumberConvertible<double> Default { get; }
  }

  public static class numberformat
  {
    static string currencyformat(double value, INumberFormat<double> waehrung, bool optionaldigits)
    {
      return waehrung.Format(value, optionaldigits);
    }

    /// <summary>
    /// Rounds to digits significant digits. With 12345 and 2 digits, the factor exponent is
    /// ceil(log10 12345) - 2 = 3, so 12.345 rounds to 12, giving 12000. Math.Round rounds halves to
    /// even, so 12.5 becomes 12. Zero, and digits of 0 or less, return the value unchanged.
    /// </summary>
    public static double RoundMantissa(double value, int digits)
    {
      if (digits > 0)
        if (value != 0)
        {
          double faktor = Math.Ceiling(Math.Log10(Math.Abs(value))) - digits;
          value /= Math.Pow(10, faktor);
          value = Math.Round(value);
          value *= Math.Pow(10, faktor);
        }
      return value;
    }
    /// <summary>
    /// Same scaling as RoundMantissa but uses floor, which moves negative values away from zero:
    /// -12345 with 2 digits becomes -13000.
    /// </summary>
    public static double FloorMantissa(double value, int digits)
    {
      if (digits > 0)
        if (value != 0)
        {
          double faktor = Math.Ceiling(Math.Log10(Math.Abs(value))) - digits;
          value /= Math.Pow(10, faktor);
          value = Math.Floor(value);
          value *= Math.Pow(10, faktor);
        }
      return value;
    }

    /// <summary>
    /// Infinity skips rounding and the formatter and is written by double.ToString; NaN passes
    /// through unchanged. The default mantissaDigits of -1 means no rounding.
    /// </summary>
    public static string format(double value, INumberFormat<double> formatter, int mantissaDigits = -1, bool optionaldigits = false)
    {
      if (double.IsInfinity(value))
        return value.ToString();

      value = RoundMantissa(value, mantissaDigits);

      return formatter.Format(value, optionaldigits);
    }

    /// <summary>
    /// Only the currency style uses waehrung and optionaldigits. Percent and every other style use
    /// the static templates, e.g. percent turns 0.125 into "12.5%", and the default style turns
    /// 1234.567 into "1,234.57" in en-US.
    /// </summary>
    public static string format(double value, numberstyle style, INumberFormat<double> waehrung, int mantissaDigits = -1, bool optionaldigits = false)
    {
      if (double.IsInfinity(value))
        return value.ToString();

      value = RoundMantissa(value, mantissaDigits);

      String res;
      switch (style)
      {
        case numberstyle.currency:
          {
            res = currencyformat(value, waehrung, optionaldigits);
            break;
          }
        case numberstyle.percent:
          {
            res = percentformat(value);
            break;
          }
        default:
          {
            res = unitlessformat(value);
            break;
          }
      }
      return res;
    }
    /// <summary>
    /// "percent" and "currency" match case-sensitively; any other string, null included, is
    /// formatted as unitless.
    /// </summary>
    public static string format(double value, string style, INumberFormat<double> waehrung, int mantissaDigits = -1, bool optionaldigits = false)
    {
      if (double.IsInfinity(value))
        return value.ToString();
      value = RoundMantissa(value, mantissaDigits);
      String res;
      switch (style)
      {
        case "percent":
          {
            res = percentformat(value);
            break;
          }
        case "currency":
          {
            res = currencyformat(value, waehrung, optionaldigits);
            break;
          }
        default:
          {
            res = unitlessformat(value);
            break;
          }
      }
      return res;
    }

    /// <summary>
    /// NaN gives an empty string only when EmptyIfNDef is set; otherwise it is formatted like any
    /// other value.
    /// </summary>
    public static string format(double value, numberstyle style, INumberFormat<double> waehrung, bool EmptyIfNDef, int digits = -1, bool optionaldigits = false)
    {
      if (Double.IsNaN(value) & EmptyIfNDef)
        return String.Empty;
      return format(value, style, waehrung, digits, optionaldigits);
    }

    public static string format(double value, string style, INumberFormat<double> waehrung, bool EmptyIfNDef, int digits = -1, bool optionaldigits = false)
    {
      if (Double.IsNaN(value) & EmptyIfNDef)
        return String.Empty;
      return format(value, style, waehrung, digits, optionaldigits);
    }

    /// <summary>
    /// Multiplies by 100 itself and ignores any currency format's exponent.
    /// </summary>
    static string percentformat(double value)
    {
      return String.Format(m_percent, value * 100);
    }
    static string unitlessformat(double value)
    {
      return String.Format(m_unitless, value);
    }

    /// <summary>
    /// Public, mutable templates: assigning them changes every percent or unitless output of this
    /// class.
    /// </summary>
    public static string m_percent = "{0:#,##0.#}%";
    public static string m_unitless = "{0:#,##0.##}";

    /// <summary>
    /// Writable clone of the current culture's NumberFormatInfo with the NaN symbol taken from the
    /// UI culture; the shared culture data is left untouched.
    /// </summary>
    public static NumberFormatInfo GermanNumberFormat
    {
      get
      {
        NumberFormatInfo n = (NumberFormatInfo)NumberFormatInfo.CurrentInfo.Clone();
        n.NaNSymbol = NaNSymbol;
        return n;
      }
    }

    /// <summary>
    /// Read from the UI culture on each access, not cached.
    /// </summary>
    public static string NaNSymbol
    {
      get
      {
        return Thread.CurrentThread.CurrentUICulture.NumberFormat.NaNSymbol;
      }
    }
  }
}
