/*
 * Untyped user-settings storage that gets and sets objects by string key.
 */
namespace Evdavik.Infrastructure {
  public interface IUserSettingsStorage {
    object Get(string key);
    void Set(string key, object value);
  }
}
