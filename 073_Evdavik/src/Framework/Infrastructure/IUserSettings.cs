/*
 * Reads and writes user settings through typed keys; GetValue also takes an optional default
 * value.
 */
namespace Evdavik.Framework.Infrastructure {
  public interface IUserSettings {
    T GetValue<T>(UserSettingKey<T> key, T defaultValue = default);
    void SetValue<T>(UserSettingKey<T> key, T value);
  }

}
