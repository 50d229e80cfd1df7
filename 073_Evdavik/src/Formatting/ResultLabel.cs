namespace Evdavik.Formatting {
  /// <summary>
  /// The labels of simulation results together: positions (name, number format), periods and
  /// alternatives.
  /// </summary>
  public class ResultLabel {
    public ResultLabel(IResultPositionLabel resultPosition, IPeriodLabel period, IAlternativeLabel alternative) {
      ResultPosition = resultPosition;
      Period = period;
      Alternative = alternative;
    }

    public IResultPositionLabel ResultPosition { get; }
    public IPeriodLabel Period { get; }
    public IAlternativeLabel Alternative { get; }
  }

  /// <summary>Short forms of the label calls with the standard grading.</summary>
  public static class ResultLabelExtension {
    public static string PositionLabel(this IResultPositionLabel label, string name) => label.PositionLabel(name, FormatGrading.Standard);
    public static INumberFormat<double> PositionFormatter(this IResultPositionLabel label, string name) => label.PositionFormatter(name, FormatGrading.Standard);
    public static string NumberToName(this IPeriodLabel label, int period) => label.NumberToName(period, FormatGrading.Standard);
  }
}
