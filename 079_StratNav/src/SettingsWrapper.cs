/*
 * Reads application settings by name and gives the running application's version.
 */
using Microsoft.VisualBasic.ApplicationServices;
using static System.Reflection.Assembly;
using System;

namespace StratNav
{
    public static class SettingsWrapper
    {
        public static bool IsCurrentVersion(string settingName) =>
            Version.Parse(Properties.Settings.Default[settingName].ToString()) == ApplicationVersion.Version;

        public static bool SettingExists(string settingName)
        {
            try
            {
                return Properties.Settings.Default[settingName] != null;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Falls back to the calling assembly when there is no entry assembly.
        /// </summary>
        public static AssemblyInfo ApplicationVersion => new AssemblyInfo(GetEntryAssembly() ?? GetCallingAssembly());
    }
}
