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
    Computed = 3
  }
}
