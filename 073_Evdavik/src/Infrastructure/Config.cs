namespace Evdavik.Infrastructure {
  /// <summary>
  /// Central key of the configuration stack the program started with (set by the start, InitKatalog).
  /// </summary>
  public static class Config {
    public static readonly CentralKey<IConfigStack> Key = "Config";
  }
}
