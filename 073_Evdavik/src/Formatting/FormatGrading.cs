namespace Evdavik.Formatting {
  /// <summary>
  /// How much text a label or number gets: Brief shorter, Full longer than Standard.
  /// </summary>
  public enum FormatGrading {
    Standard = 0,
    Brief = 1,
    Full = 2,
    Short = Brief,
    // values computed in the simulation (059 RFResultLabel)
    Computed = 3,
    // names used by 032/039: Coarse = the short form; Plot for chart axes, Absolute without
    // scaling to the unit, Percent for shares
    Coarse = Brief,
    Plot = 4,
    Absolute = 5,
    Percent = 6,
    // 084: the plain label without extras
    Raw = Standard,
    // 086: percentages of the abort condition / rating PD
    A33_Prozent = Percent,
    // labels of chart bars and of the position trees of the WPF result views (089)
    Bars = Plot,
    // names used by 037: Exact = full precision, Middle/None = the standard form
    Exact = Full, Middle = Standard, None = Standard,
    // names used by 012: Long = the full name (periods), Label = the plain position label, abbreviate = the short form
    Long = Full, Label = Standard, abbreviate = Brief,
    // 085: period labels on chart axes (WACC chart)
    schlumberger = Plot
  }
}
