using System.Globalization;
using System.IO;

namespace Evdavik.Framework.Environment {
  /// <summary>
  /// Environment values the host fills in at start (NavBase.Program); the paths default to the
  /// user's application data and temp folders.
  /// </summary>
  public class AppEnvironment : IAppEnvironment {
    public CultureInfo CurrentCulture { get; set; } = CultureInfo.CurrentCulture;
    public string ExecutablePath { get; set; }
    public string UserDataPath { get; set; } = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
    public string TempFilePath { get; set; } = Path.GetTempPath();
    public string ProductVersion { get; set; }
  }

  /// <summary>
  /// Central key of the environment service.
  /// </summary>
  public static class Only {
    public static readonly CentralKey<IAppEnvironment> AppEnvironmentKey = "AppEnvironment";
  }
}
