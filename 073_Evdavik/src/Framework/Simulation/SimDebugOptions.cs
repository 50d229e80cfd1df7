namespace Evdavik.Framework.Simulation {
  /// <summary>
  /// Whether debug files are written; OneTime writes them for a single run.
  /// </summary>
  public enum FileDebugging {
    RemoteDebugging = 0,
    OneTime = 1,
    Enabled = 2,
    Disabled = 3
  }

  /// <summary>
  /// File format used for the debug output.
  /// </summary>
  public enum FileTypeDebugging {
    TabSeparated = 0,
    Excel = 1,
    ZipPackageCSV = 2,
    ZipPackageExcel = 3
  }

  /// <summary>
  /// Details of the simulation debug output stored in the document.
  /// </summary>
  public interface ISimDebugOptions {
    /// <summary>
    /// Hide info of the input paramaters
    /// </summary>
    bool HideConstants { get; }
    /// <summary>
    /// Output Format e.g. Excel or TabSeparatedValues
    /// </summary>
    FileTypeDebugging FileType { get; }
    /// <summary>
    /// Saved path of the debug output
    /// </summary>
    string DebugFolder { get; }
    /// <summary>
    /// State of the debug output
    /// </summary>
    FileDebugging FileDebugging { get; }
    /// <summary>
    /// Number of the alternative the debug output is written for.
    /// </summary>
    int DebugAlternative { get; }
  }
}
