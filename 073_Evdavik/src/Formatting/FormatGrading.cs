namespace Evdavik.Formatting {
  /// <summary>
  /// How much text a label or number gets: Brief shorter, Full longer than Standard.
  /// </summary>
  public enum FormatGrading {
    Standard = 0,
    Brief = 1,
    Full = 2
  }
}
