using Evdavik.AppComposition.Markup;
using Evdavik.Sim;

namespace Evdavik.Aggr
{
    /// <summary>
    /// The catalog elements the program reads from its configuration (Application setup, main menu)
    /// and the central keys under which the start registers the quantile and niveau managers.
    /// </summary>
    public static class Catalogs
    {
        public static readonly Key<Cat, AppSetup> Application = new Key<Cat, AppSetup>("Application");
        public static readonly Key<Cat, Evdavik.Commands.Menu> MainMenu = new Key<Cat, Evdavik.Commands.Menu>("MainMenu");
        public static readonly CentralKey<QuantilManager> QuantilManager = "QuantilManager";
        public static readonly CentralKey<NiveauManager> NiveauManager = "NiveauManager";
    }

    public static class _CatalogsExtension
    {
        /// <summary>The configured main menu, or null when the configuration has none.</summary>
        public static Evdavik.Commands.Menu MainMenu(this IReadOnlyCatalog catalog) => catalog.Get(Catalogs.MainMenu);
    }
}
