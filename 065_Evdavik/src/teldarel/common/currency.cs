/*
 * Describes one number format: decimal digits, a unit text with an optional exponent text, and a
 * power of a base by which stored values are scaled for display. Setting exponent or exponentbase
 * rebuilds the scale object that the Format methods use, and each property setter raises
 * PropertyChanged only on a real change. Formatting scales the value, builds a grouped .NET
 * pattern from digits and places the unit by the UI culture's currency pattern, or appends only
 * the parts chosen by flags. Parsing strips a unit or a T/M suffix and multiplies back by the base
 * raised to the exponent. Static instances provide shared percent, plain and general formats.
 */
using System;
using System.Threading;
using System.ComponentModel;


using Evdavik.Formatting;

namespace teldarel.common
{
  public class currency
    : INotifyPropertyChanged
    , INumberFormat<double>, INumberConvertible<double>, INumberConvertible<float>, INumberConvertible<decimal>
  {
    public event PropertyChangedEventHandler PropertyChanged; 


    /// <summary>
    /// Suffixes that ParseUnitAndExponent reads in front of the text. Position i stands for
    /// exponent (i+1)*3, so 'T' gives 3 and 'M' gives 6.
    /// </summary>
    public static char[] ThousandGroupChars = new char[] { 'T', 'M' };

    /// <summary>
    /// Starts from the current UI culture's currency symbol and decimal digits, with no scaling.
    /// m_base and m_scale are assigned directly because the exponent setter sees no change from 0
    /// and so never calls UpdateScale here.
    /// </summary>
    public currency()
    {
      text = Thread.CurrentThread.CurrentUICulture.NumberFormat.CurrencySymbol;
      digits = Thread.CurrentThread.CurrentUICulture.NumberFormat.CurrencyDecimalDigits;
      exponent = 0;
      exponenttext = string.Empty;
      name = "currency";

      m_base = 10;
      m_scale = NoScale.Instance;
    }

    /// <summary>
    /// Keeps m_scale in step with m_exponent and m_base. Exponent 0 with base 10 needs no
    /// conversion; any other pair gets the factor base^exponent, e.g. exponent -2 with base 10
    /// gives 0.01.
    /// </summary>
    private void UpdateScale()
    {
      if (m_exponent == 0 && m_base == 10)
      {
        m_scale = NoScale.Instance;
        return;
      }

      m_scale = new DefaultScale(m_exponent, m_base);
    }

    /// <summary>
    /// Shallow copy: the scale object is shared, and the copy starts with no PropertyChanged
    /// subscribers, so changes to it reach none of the original's listeners.
    /// </summary>
    public currency Clone()
    {
      currency cp = (currency)MemberwiseClone();
      cp.PropertyChanged = null;
      return cp;
    }

    /// <summary>
    /// Builds a .NET custom numeric pattern with thousands grouping. For example, digits 2 gives
    /// "#,##0.00", or "#,##0.##" with optional digits, which drops trailing zeros; digits of zero
    /// or less give "#,##0".
    /// </summary>
    static string CurrencyFormatString(int digits, bool optionaldigits)
    {
      if (digits > 0)
        return "#,##0" + ".".PadRight(digits + 1, optionaldigits ? '#' : '0');
      return "#,##0";
    }

    /// <summary>
    /// These one-argument overloads always show every decimal digit.
    /// </summary>
    public string Format(double value)
    {
      return Format(value, false);
    }
    public string Format(float value)
    {
      return Format(value, false);
    }
    public string Format(decimal value)
    {
      return Format(value, false);
    }

    /// <summary>
    /// Converts the stored value to view scale, formats the digits with the current culture, then
    /// places exponenttext plus text by the UI culture's pattern. For example, 0.125 on
    /// percentonedigit becomes 12.5 and then "12.5 %" under pattern 3.
    /// </summary>
    public string Format(double value, bool optionaldigits = false)
    {
      value = m_scale.StorageToView(value);
      return FormatStringMitWaehrung(string.Format("{0:" + CurrencyFormatString(digits, optionaldigits) + "}", value), exponenttext + text);
    }
    public string Format(float value, bool optionaldigits = false)
    {
      return Format((double)value, optionaldigits);
    }
    public string Format(decimal value, bool optionaldigits = false)
    {
      // The value passes through double, so a decimal is formatted at double precision.
      return Format((double)(double)value, optionaldigits);
    }

    /// <summary>
    /// Joins only the parts whose flags are set, always in the order number, exponenttext, text,
    /// with no space and no culture pattern. For example, Value plus Unit on percentonedigit turns
    /// 0.125 into "12.5%".
    /// </summary>
    string _innerformat(double value, NumberFormatFlag nff)
    {
      string str = string.Empty;

      if (nff.HasFlag(NumberFormatFlag.Value))
      {
        value = m_scale.StorageToView(value);
        str += string.Format("{0:" + CurrencyFormatString(digits, nff.HasFlag(NumberFormatFlag.Optionaldigits)) + "}", value);
      }
      if (nff.HasFlag(NumberFormatFlag.ExponentAndUnit))
      {
        str += exponenttext;
      }
      if (nff.HasFlag(NumberFormatFlag.Unit))
      {
        str += text;
      }

      return str;
    }

    public string Format(double value, NumberFormatFlag nff)
    {
      return _innerformat(value, nff);
    }
    /// <summary>The value with unit (the name 043 ReportCredits formats by).</summary>
    public string format(double value) => Format(value);
    public string Format(float value, NumberFormatFlag nff)
    {
      return _innerformat(value, nff);
    }
    public string Format(decimal value, NumberFormatFlag nff)
    {
      return _innerformat((double)value, nff);
    }

    [Obsolete]
    public string FormatOhneWaehrung(double value)
    {
      // Returns the scaled number alone, without exponenttext or text.
      return _innerformat(value, NumberFormatFlag.Value);
    }

    private string FormatString()
    {
      return CurrencyFormatString(digits, false);
    }

    /// <summary>
    /// The bare number pattern, with no scaling and no unit.
    /// </summary>
    public string FormatStringWithoutConversionWithoutUnit
    {
      get { return CurrencyFormatString(digits, false); }
    }


    /// <summary>
    /// The number pattern with the unit placed per the UI culture, e.g. "#,##0.00 €" under pattern
    /// 3 with two digits and text "€".
    /// </summary>
    private string FormatStringMitWaehrung()
    {
      return FormatStringMitWaehrung(FormatString(), exponenttext + text);
    }

    /// <summary>
    /// Placement comes from the UI culture's CurrencyPositivePattern, while the digits in Format
    /// come from the current culture. Pattern 1 puts the unit directly after the number, 2 before
    /// it with a space, 3 after it with a space, and 0 or any other value directly before it.
    /// </summary>
    static string FormatStringMitWaehrung(string numberformat, string waehrung)
    {
      switch (Thread.CurrentThread.CurrentUICulture.NumberFormat.CurrencyPositivePattern)
      {
        case 1:
          return numberformat + waehrung;
        case 2:
          return waehrung + " " + numberformat;
        case 3:
          return numberformat + " " + waehrung;
        default:
          return waehrung + numberformat;
      }
    }

    /// <summary>
    /// Checks only a bare number in the current culture, so a string that still carries the unit
    /// fails here, even though Parse would strip it.
    /// </summary>
    public bool IsValid(string value)
    {
      double dummy;
      return double.TryParse(value, out dummy);
    }

    /// <summary>
    /// The explicit Parse overloads strip only the unit. The float and decimal versions cast the
    /// double result, and the decimal cast throws OverflowException for NaN, infinities or
    /// out-of-range values.
    /// </summary>
    double IConvertibleType<double>.Parse(string value)
    {
      return Parse(value);
    }
    float IConvertibleType<float>.Parse(string value)
    {
      return (float)Parse(value);
    }
    decimal IConvertibleType<decimal>.Parse(string value)
    {
      return (decimal)Parse(value);
    }
    /// <summary>
    /// With allowUnitAndExponent the T/M-aware stripping applies. Otherwise only the trailing unit
    /// is removed and the format's own exponent is kept. double.Parse throws if what remains is not
    /// a number.
    /// </summary>
    public double Parse(string value, bool allowUnitAndExponent = false)
    {
      int exponent;
      if (allowUnitAndExponent)
        ParseUnitAndExponent(ref value, out exponent);
      else
        ParseUnit(ref value, out exponent);
      // Multiplies the parsed number by base^exponent, e.g. "12.5" on a percent format becomes
      // 0.125 and "12 T€" becomes 12000.
      return double.Parse(value) * Math.Pow(m_base, exponent);
    }
    float INumberConvertible<float>.Parse(string value, bool allowUnitAndExponent)
    {
      return (float)Parse(value, allowUnitAndExponent);
    }
    decimal INumberConvertible<decimal>.Parse(string value, bool allowUnitAndExponent)
    {
      return (decimal)Parse(value, allowUnitAndExponent);
    }

    protected void ParseUnit(ref string value, out int exponent)
    {
      // Strips the combined unit from the end and returns the format's own exponent, so "12.5 %"
      // on a percent format leaves "12.5" with exponent -2.
      exponent = this.exponent;
      value = value.Trim();
      if (value.EndsWith(unit))
        value = value.Substring(0, value.Length - unit.Length).Trim();
    }

    protected void ParseUnitAndExponent(ref string value, out int exponent)
    {
      // Looks only for text, not exponenttext. Once text is found the exponent restarts at 0, and
      // a following T or M in any case sets it to 3 or 6, e.g. "12 T€" with text "€" leaves "12"
      // with exponent 3. With null text, or no match, the format's own exponent stays.
      exponent = this.exponent;
      value = value.Trim();
      if (text != null)
      {
        if (value.EndsWith(text))
        {
          value = value.Substring(0, value.Length - text.Length).Trim();


          exponent = 0;
          for (int i = 0; i < ThousandGroupChars.Length; i++)
          {
            if (value.EndsWith(ThousandGroupChars[i].ToString(), StringComparison.CurrentCultureIgnoreCase))
            {
              value = value.Substring(0, value.Length - 1).Trim();
              exponent = (i + 1) * 3;
              break; // exponent is set
            }
          }
        }
      }
    }

    /// <summary>
    /// Always uses the T/M-aware stripping. result is written only on success, and scaling is
    /// skipped when the exponent is 0.
    /// </summary>
    public bool TryParse(string value, ref double result)
    {
      int exponent;
      ParseUnitAndExponent(ref value, out exponent);

      double temp;
      if (double.TryParse(value, out temp))
      {
        result = temp;
        if (exponent != 0)
          result *= Math.Pow(m_base, exponent);

        return true;
      }

      return false;
    }

    /// <summary>
    /// Setters raise PropertyChanged only when the value really changes; NumberFormats and NoText
    /// copies listen to these events.
    /// </summary>
    public int digits
    {
      get { return m_digits; }
      set
      {
        if (value != m_digits)
        {
          m_digits = value;
          PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(digits)));
        }
      }
    }

    public int exponent
    {
      get { return m_exponent; }
      set
      {
        if (value != m_exponent)
        {
          m_exponent = value;
          // The scale is rebuilt before the event fires, so listeners already see the new
          // conversion.
          UpdateScale();
          PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(exponent)));
        }
      }
    }
    public int exponentbase
    {
      get { return m_base; }
      set
      {
        if (value != m_base)
        {
          m_base = value;
          UpdateScale();
          PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(exponentbase)));
        }
      }
    }
    public string exponenttext
    {
      get { return m_exponentText; }
      set
      {
        if (value != m_exponentText)
        {
          m_exponentText = value;
          PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(exponenttext)));
        }
      }
    }

    public string name
    {
      get { return m_name; }
      set
      {
        if (value != m_name)
        {
          m_name = value;
          PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(name)));
        }
      }
    }

    public string text
    {
      get { return m_text; }
      set
      {
        if (value != m_text)
        {
          m_text = value;
          PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(text)));
        }
      }
    }
    /// <summary>
    /// Combined suffix used by ParseUnit; null parts count as empty in the concatenation.
    /// </summary>
    public string unit
    {
      get { return exponenttext + text; }
    }

    IScale<double> INumberFormat<double>.Scale
    {
      get { return m_scale; }
    }
    public IScale<float> Scale
    {
      get { throw new NotImplementedException(); }
    }
    IScale<decimal> INumberFormat<decimal>.Scale
    {
      get { throw new NotImplementedException(); }
    }

    /// <summary>
    /// Shared, mutable instances: changing one, for example its digits, changes every formatter
    /// that uses it, so clone first to adapt one. The percent formats store fractions (exponent
    /// -2), so 0.125 shows as 12.5.
    /// </summary>
    static public currency percentoneoptionaldigit { get; } = new currency() { digits = 1, exponent = -2, text = "%", name = "percentoptionaldigit" };
    static public currency percentonedigit { get; } = new currency() { digits = 1, exponent = -2, text = "%", name = "percentonedigit" };
    static public currency percentnodigit { get; } = new currency() { digits = 0, exponent = -2, text = "%", name = "percentnodigit" };
    static public currency percenttwodigits { get; } = new currency() { digits = 2, exponent = -2, text = "%", name = "percenttwodigits" };
    /// <summary>
    /// These formats have null text, so no unit is appended; unitless and unitlessbrief keep
    /// exponent 0 and therefore NoScale.
    /// </summary>
    static public currency N { get; } = new currency() { digits = 0, exponent = 0, text = null, name = "N" };
    static public currency N1 { get; } = new currency() { digits = 1, exponent = 0, text = null, name = "N1" };
    static public currency N2 { get; } = new currency() { digits = 2, exponent = 0, text = null, name = "N2" };
    static public currency unitlessbrief { get; } = new currency() { digits = 2, text = null, name = "unitlessbrief" };
    static public currency unitless { get; } = new currency() { digits = 2, text = null, name = "unitless" };
    /// <summary>
    /// Format that ignores unit, scaling and digits and always uses the "G" standard format.
    /// </summary>
    static public INumberConvertible<double> general { get; } = new GeneralFormat();


    class GeneralFormat
      : INumberConvertible<double>
    {
      IScale<double> INumberFormat<double>.Scale
      {
        get { throw new NotImplementedException(); }
      }

      public string Format(double value)
      {
        return value.ToString("G");
      }

      /// <summary>
      /// The digit and flag arguments are ignored.
      /// </summary>
      public string Format(double value, bool optionaldigits = false)
      {
        return value.ToString("G");
      }

      public string Format(double value, NumberFormatFlag nff)
      {
        return value.ToString("G");
      }

      /// <summary>
      /// Parses the plain number with the current culture; the unit flag is ignored.
      /// </summary>
      public double Parse(string text, bool allowUnitAndExponent = false)
      {
        return double.Parse(text);
      }

      public double Parse(string text)
      {
        return double.Parse(text);
      }

      string INumberFormat<double>.FormatString()
      {
        return "G";
      }
    }

    public currency NoText()
    {
      // The copy has no exponenttext or text but keeps the scale. It is subscribed to this
      // instance, so later changes here to exponent, base or digits are copied into it, and this
      // instance holds a reference to the copy through the event.
      var cp = Clone();
      cp.text = null;
      cp.exponenttext = null;
      PropertyChanged += cp.Currency_PropertyChanged;
      return cp;
    }
    /** change other value if the own value changes */
    void Currency_PropertyChanged(Object sender, PropertyChangedEventArgs e)
    {
      // Only exponent, base and digits are taken from the sender; changes to text, exponenttext or
      // name are not followed.
      var cp = sender as currency;
      if (cp != null)
      {
        if (e.PropertyName == nameof(exponent))
          this.exponent = cp.exponent;
        if (e.PropertyName == nameof(exponentbase))
          this.exponentbase = cp.exponentbase;
        if (e.PropertyName == nameof(digits))
          this.digits = cp.digits;
      }
    }

    #region INumberFormat Implementation

    string INumberFormat<double>.FormatString()
    {
      return FormatStringMitWaehrung();
    }
    string INumberFormat<float>.FormatString()
    {
      throw new NotImplementedException();
    }
    string INumberFormat<decimal>.FormatString()
    {
      throw new NotImplementedException();
    }

    #endregion


    /// <summary>
    /// Backing state for the properties. m_scale is derived from m_exponent and m_base, and
    /// UpdateScale replaces it with a new object instead of changing it.
    /// </summary>
    int m_digits;
    int m_exponent;
    int m_base;
    string m_exponentText;
    string m_name;
    string m_text;
    IScale<double> m_scale;

    /// <summary>
    /// Identity conversion shared as one object; the private constructor keeps Instance the only
    /// one.
    /// </summary>
    public class NoScale : IScale<double>
    {
      NoScale()
      { }

      public static readonly IScale<double> Instance = new NoScale();
      public double StorageToView(double value)
      {
        return value;
      }

      public double ViewToStorage(double value)
      {
        return value;
      }
    }

    /// <summary>
    /// A stored value equals the view value times base^exponent: with exponent 3 and base 10, 12000
    /// shows as 12 and 12 is stored as 12000.
    /// </summary>
    class DefaultScale : IScale<double>
    {
      double m_faktor;

      public DefaultScale(int exponent, int @base)
      {
        m_faktor = Math.Pow(@base, exponent);
      }

      public double ViewToStorage(double value)
      {
        return value * m_faktor;
      }

      public double StorageToView(double value)
      {
        return value / m_faktor;
      }
    }
  }
}
