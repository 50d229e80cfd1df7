/*
 * Reads and writes per-key user settings kept in the UserTableSettings entry of the central
 * settings service. If that entry is absent, Get_Item returns null and Set_Item does nothing.
 */
using Evdavik.Commands;
using Evdavik.Services;

namespace Evdavik
{
    public static class TableSettings
    {
        public static UserSettings Get_Item(string key)
        {
            var st = Central.Instance.Settings().Get<UserTableSettings>(UserTableSettings.DefaultSettingsName);
            return st?.GetItem(key);
        }

        public static void Set_Item(string key, UserSettings value)
        {
            value.name = key;
            var st = Central.Instance.Settings().Get<UserTableSettings>(UserTableSettings.DefaultSettingsName);
            st?.SetItem(value);
        }
    }
}
