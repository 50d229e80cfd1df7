namespace Evdavik.Framework.Infrastructure {
  /// <summary>
  /// Typed name of a user setting.
  /// </summary>
  public class UserSettingKey<T> : Key<IUserSettings, T> {
    public UserSettingKey(string name) : base(name) { }

    public static implicit operator UserSettingKey<T>(string name) {
      return new UserSettingKey<T>(name);
    }
  }
}
