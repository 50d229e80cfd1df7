// The program's .NET settings (read and written by LicenseClient and SettingsWrapper); the user
// settings that Main defines through My.SettingsRegister are added to this class at run time.
namespace StratNav.Properties
{
    [global::System.Configuration.SettingsProvider(typeof(global::System.Configuration.LocalFileSettingsProvider))]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default => defaultInstance;

        /// <summary>The release asks for the stored licence to be deleted once.</summary>
        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool AppForceLicenseDeletion => (bool)this["AppForceLicenseDeletion"];

        /// <summary>The release asks for the licence to be updated once.</summary>
        [global::System.Configuration.ApplicationScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool AppRequiresLicenseUpdate => (bool)this["AppRequiresLicenseUpdate"];

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool ForceLicenseDeletion
        {
            get => (bool)this["ForceLicenseDeletion"];
            set => this["ForceLicenseDeletion"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("False")]
        public bool RequiresLicenseUpdate
        {
            get => (bool)this["RequiresLicenseUpdate"];
            set => this["RequiresLicenseUpdate"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0.0.0.0")]
        public string ForcedLicenseDeletionLastVersion
        {
            get => (string)this["ForcedLicenseDeletionLastVersion"];
            set => this["ForcedLicenseDeletionLastVersion"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue("0.0.0.0")]
        public string RequiredLicenseUpdateLastVersion
        {
            get => (string)this["RequiredLicenseUpdateLastVersion"];
            set => this["RequiredLicenseUpdateLastVersion"] = value;
        }
    }
}
