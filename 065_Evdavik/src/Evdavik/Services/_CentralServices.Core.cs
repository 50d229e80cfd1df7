using Evdavik.Framework.Katalog;

namespace Evdavik.Services
{
    /// <summary>
    /// Accessors of the well-known services of Sole; each is null when the service is neither set
    /// nor can be created.
    /// </summary>
    public static partial class _CentralServices
    {
        public static IConsole Console(this ICentralServiceProvider services) => services.Get(Sole.Console);

        /// <summary>
        /// Console that translates its messages first.
        /// </summary>
        public static IConsole LocaleConsole(this ICentralServiceProvider services) => services.Get(Sole.LocaleConsole);

        public static ILocalizeString Translator(this ICentralServiceProvider services) => services.Get(Sole.Translator);

        public static IErrorHandler ErrorHandler(this ICentralServiceProvider services) => services.Get(Sole.ErrorHandler);

        public static ISettings Settings(this ICentralServiceProvider services) => services.Get(Sole.Settings);

        public static IResourceCulture Resources(this ICentralServiceProvider services) => services.Get(Sole.Resources);

        public static IKatalog Catalog(this ICentralServiceProvider services) => services.Get(Sole.Catalog) as IKatalog;
    }
}
