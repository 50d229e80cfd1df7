/*
 * Custom formatters for composite formatting. Passed as the provider to string.Format, they return
 * themselves as ICustomFormatter and so receive every format item. NumberFormatFormatter maps
 * format specifiers to INumberFormat instances and falls back to IFormattable with an inner
 * provider. The two subclasses register the numberstyle names currency, percent and raw, with or
 * without unit text, and NumberFormatInvariant ignores the specifier and writes invariant-culture
 * text.
 */
using Evdavik.Collections;
using Evdavik.Formatting;
using System;
using System.Globalization;


namespace teldarel.common
{
  public class NumberFormatFormatter : ICustomFormatter, IFormatProvider
  {
    /// <summary>
    /// Provider for everything not registered here; it defaults to the current culture's
    /// NumberFormatInfo.
    /// </summary>
    internal readonly IFormatProvider m_inner;
    /// <summary>
    /// Maps a specifier to its format; created with an ordinal case-insensitive comparer and null
    /// as its default value.
    /// </summary>
    ShortDictionary<string, INumberFormat<double>> m_formats = new ShortDictionary<string, INumberFormat<double>>(default(INumberFormat<double>), StringComparer.OrdinalIgnoreCase);

    public NumberFormatFormatter(IFormatProvider inner = null)
    {
      m_inner = inner ?? NumberFormatInfo.CurrentInfo;
    }

    public NumberFormatFormatter(string formatspecifier, INumberFormat<double> currency, IFormatProvider inner)
      : this(inner)
    {
      SetFormat(formatspecifier, currency);
    }

    public void SetFormat(string formatspecifier, INumberFormat<double> format)
    {
      m_formats[formatspecifier] = format;
    }

    /// <summary>
    /// A registered specifier wins, and the argument must then be a boxed double, since the
    /// unboxing cast throws InvalidCastException for other types. Otherwise IFormattable values use
    /// m_inner, so "{0:N2}" keeps its standard meaning. The formatProvider argument is not used.
    /// </summary>
    public string Format(string format1, object argd, IFormatProvider formatProvider)
    {
      INumberFormat<double> format;
      if (format1 != null && m_formats.TryGetValue(format1, out format))
        return format.Format((double)argd, false);

      var formattable = argd as IFormattable;
      if (formattable != null)
        return formattable.ToString(format1, m_inner);

      throw new NotSupportedException(string.Format("unknown format {0} and type {1} is not IFormattalbe", format1, argd.GetType()));
    }

    /// <summary>
    /// Answering ICustomFormatter with itself is what makes string.Format send each item through
    /// Format; other services come from the inner provider.
    /// </summary>
    public object GetFormat(Type service)
    {
      if (service == typeof(ICustomFormatter))
        return this;
      else
        return m_inner.GetFormat(service);
    }
  }

  public class CurrencyFormatter : NumberFormatFormatter
  {
    /// <summary>
    /// "{0:currency}" uses the given format, "{0:percent}" the shared one-digit percent format and
    /// "{0:raw}" the shared unitless one; the inner provider is the current culture.
    /// </summary>
    public CurrencyFormatter(INumberFormat<double> currency)
    {
      SetFormat(numberstyle.currency.ToString(), currency);
      SetFormat(numberstyle.percent.ToString(), teldarel.common.currency.percentoneoptionaldigit);
      SetFormat(numberstyle.raw.ToString(), teldarel.common.currency.unitless);
    }
  }

  public class CurrencyFormatterWithoutUnit : NumberFormatFormatter
  {
    /// <summary>
    /// The casts require a currency instance. Each format is cloned before its unit is removed, so
    /// the caller's format and the shared static formats keep their text.
    /// </summary>
    public CurrencyFormatterWithoutUnit(INumberConvertible<double> currency)
    {
      SetFormat(numberstyle.currency.ToString(), CleanUnit(((teldarel.common.currency)currency).Clone()));
      SetFormat(numberstyle.percent.ToString(), CleanUnit(teldarel.common.currency.percentoneoptionaldigit.Clone()));
      SetFormat(numberstyle.raw.ToString(), CleanUnit(teldarel.common.currency.unitless.Clone()));
    }

    /// <summary>
    /// Changes and returns the given instance. Scaling stays, so a percent format still shows 0.125
    /// as 12.5.
    /// </summary>
    teldarel.common.currency CleanUnit(teldarel.common.currency currency)
    {
      currency.text = null;
      currency.exponenttext = null;
      return currency;
    }
  }

  /// <summary>
  /// Singleton that writes every item as "{0}" with the invariant culture, whatever its specifier.
  /// </summary>
  public class NumberFormatInvariant : ICustomFormatter, IFormatProvider
  {
    public static NumberFormatInvariant Instance { get; } = new NumberFormatInvariant();

    public string Format(string format1, object argd, IFormatProvider formatProvider)
    {
      return string.Format(NumberFormatInfo.InvariantInfo, "{0}", argd);
    }

    public object GetFormat(Type service)
    {
      if (service == typeof(ICustomFormatter))
        return this;
      else
        return NumberFormatInfo.InvariantInfo.GetFormat(service);
    }
  }
}
