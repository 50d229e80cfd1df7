namespace Evdavik.GlobalRes
{
  public enum SettingsScope
  {
    /// <summary>
    /// Zero is the default value of an unset field of this enum.
    /// </summary>
    unknown = 0,
    user = 1,
    application = 2,
    session = 3,
    // Names the callers use for the same scopes.
    User = user,
    Application = application,
    Workspace = session
  }
}
