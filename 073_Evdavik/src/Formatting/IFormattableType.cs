namespace Evdavik.Formatting {
  /// <summary>
  /// Common base of the typed formatters, so they can be held without their value type.
  /// </summary>
  public interface IFormattableType {
  }
}
