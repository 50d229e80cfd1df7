/*
 * Exposes the AppEnum entries gathered by a ModuleLoader, either as raw sequences or as catalogs
 * keyed by entry name, ignoring case.
 */
using Evdavik.AppComposition.Markup;
using Evdavik.Services;
using Evdavik.Intern;
using System;
using System.Collections.Generic;

namespace Evdavik.AppComposition.Modules
{
    public class LoadedModules : ILoadedModules
    {
        protected readonly ModuleLoader loader;
        protected readonly ICentralServiceProvider provider;

        public LoadedModules(ModuleLoader loader, ICentralServiceProvider provider)
        {
            this.loader = loader ?? throw new ArgumentNullException("AppSetup.Loader not set");
            this.provider = provider ?? throw new ArgumentNullException();
        }

        /// <summary>
        /// The first entry with a given name wins. Each later entry with the same name, ignoring
        /// case, is dropped and reported on the locale console.
        /// </summary>
        public IReadOnlyDictionary<string, AppEnum> GetKatalog(string EnumClass)
        {
            var result = new Dictionary<string, AppEnum>(StringComparer.OrdinalIgnoreCase);
            foreach (var x in loader[EnumClass])
            {
                if (result.ContainsKey(x.Name))
                provider.LocaleConsole().Prompt("Doppelter Eintrag für " + EnumClass + ": " + x.Name, ConsoleCategory.Stamp);
                else
                result.Add(x.Name, x);
            }
            return result;
        }

        /// <summary>
        /// Both catalogs are rebuilt on every access, so the duplicate reports repeat each time.
        /// </summary>
        public IReadOnlyDictionary<string, AppEnum> NodeKatalog => GetKatalog("Node");
        public IReadOnlyDictionary<string, AppEnum> ReportKatalog => GetKatalog("Report");

        /// <summary>
        /// Returns the loader's lazy sequence, duplicates included. It is evaluated against the
        /// modules loaded at the time it is enumerated.
        /// </summary>
        public IEnumerable<AppEnum> GetEnumValues(string EnumClass)
        {
            return loader[EnumClass];
        }
    }
}
