using System;

namespace Evdavik.Formatting {
  public static class NumberFormatExtension {
    /// <summary>
    /// Parse without exceptions: false when the text is not a number of this format.
    /// </summary>
    public static bool TryParse(this INumberConvertible<double> nf, string text, out double value) {
      try {
        value = nf.Parse(text);
        return true;
      }
      catch (Exception ex) when (ex is FormatException || ex is OverflowException || ex is ArgumentException) {
        value = 0;
        return false;
      }
    }

    /// <summary>
    /// The text shown after the number: exponent text and unit, e.g. "T€".
    /// </summary>
    public static string text(this INumberFormat<double> nf) {
      return nf.Format(0.0, NumberFormatFlag.ExponentAndUnit | NumberFormatFlag.Unit);
    }

    /// <summary>
    /// The unit label shown next to input fields (exponent text and unit, e.g. "T€"); empty for
    /// formats without a unit.
    /// </summary>
    public static string unit(this INumberFormat<double> nf) {
      return nf is teldarel.common.currency c ? c.unit : string.Empty;
    }
  }
}
