using Evdavik.Infrastructure;

namespace Evdavik.Services
{
    /// <summary>
    /// Central.ConfigStack(): the configuration stack kept in the user setting "ConfigStack"
    /// (RIKOProgram.ConfigStackSettings).
    /// </summary>
    public static class _ConfigStackExtension
    {
        public const string SettingsName = "ConfigStack";

        public static IConfigStack ConfigStack(this ICentralServiceProvider services) => services.Settings()?.Get<IConfigStack>(SettingsName);
    }
}
