using System;

namespace Evdavik.Formatting {

  /// <summary>
  /// Flags combine, for example Number | Unit = 3 shows the number with its unit.
  /// </summary>
  [Flags]
  public enum NumberFormatFlag {
    None = 0,
    Number = 1,
    Unit = 2,
    Exponent = 4,
    OnlyNonZeroDigits = 8,
    // Names the formatters use for the same parts; Format shows all of them.
    Value = Number,
    Optionaldigits = OnlyNonZeroDigits,
    ExponentAndUnit = Exponent,
    Format = Number | Unit | Exponent,
  }

  /// <summary>
  /// Converts between the value shown to the user and the value stored, such as a percent shown as
  /// 5 and stored as 0.05.
  /// </summary>
  public interface IScale<T> where T : struct {
    T ViewToStorage(T value);
    T StorageToView(T value);
  }

  // ReSharper disable once InconsistentNaming
  public enum numberstyle {
    currency, 
    val = currency, // 084 UWLine: a plain amount
    percent, 
    unitless,
    // unit-less number without scaling, as format specifier "raw"
    raw,
    // the labeller gives its own format (059 RFResultLabel)
    Custom,
    // plain text cells (037 FormEditJahresabschluss)
    String,
    // names by number used by 085 (RenderKennzahlen rows; format(v, 1, ...) prints a rate): 0 amount, 1 percent, 2 plain number
    _0 = currency,
    _1 = percent,
    _2 = unitless,
    // names used by 037: whole amounts, plain numbers
    ganze = currency,
    number = unitless,
    // names used by the annual-statement controls (039)
    normal = currency,
    percentage = percent,
    Percent = percent,
    Prozent = percent,
    percentoneoptionaldigit = percent,
    numeric = unitless,
    Number = unitless,
    // 086 outcome catalogue: multiples (EV/EBIT) unitless; fix = only the format string given
    multiple = unitless,
    fix = 100,
  }

  /// <summary>
  /// The optionaldigits overload may drop digits not needed; the flag overload picks which parts
  /// are shown.
  /// </summary>
  public interface INumberFormat<T> : IFormattableType<T> where T : struct {
    string Format(T value, bool optionaldigits = false);
    string Format(T value, NumberFormatFlag nff);
    string FormatString();
    IScale<T> Scale { get; }
  }

  public interface INumberConvertible<T> : INumberFormat<T>, IConvertibleType<T> where T : struct {
    /// <summary>
    /// When allowUnitAndExponent is false, text with a unit or exponent is not accepted as input.
    /// </summary>
    T Parse(string text, bool allowUnitAndExponent);
  }
}
