/*
 * Exposes the application's current culture, its executable, user-data and temp-file paths, and
 * its product version.
 */
using System.Globalization;

namespace Evdavik.Framework.Environment {
  public interface IAppEnvironment {
    CultureInfo CurrentCulture { get; }
    string ExecutablePath { get; }
    string UserDataPath { get; }
    string TempFilePath { get; }
    string ProductVersion { get; }
  }
}
