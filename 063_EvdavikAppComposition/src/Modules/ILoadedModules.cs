/*
 * Read-only access to enum items of loaded modules, by enum class name or through node and report
 * catalogs keyed by string.
 */
using System.Collections.Generic;

#pragma warning disable 1591   //  Xml Comment of Member missing

namespace Evdavik.AppComposition.Modules
{
	public interface ILoadedModules
	{
		IReadOnlyDictionary<string, Markup.AppEnum> GetKatalog(string EnumClass);
		IReadOnlyDictionary<string, Markup.AppEnum> NodeKatalog   { get; }
		IReadOnlyDictionary<string, Markup.AppEnum> ReportKatalog { get; }

		IEnumerable<Markup.AppEnum> GetEnumValues(string EnumClass);
	}
}
