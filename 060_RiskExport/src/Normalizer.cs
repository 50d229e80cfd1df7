/*
 * Resolves display titles and an ordering key for a risk from the central catalog's risk
 * categories, and strips a field title prefix from text. Each lookup falls back to an empty string
 * when the category or field is absent.
 */
using norlebex.Risiken;
using norlebex.Risiken.data;
using teldarel.data;
using Evdavik;
using System.Linq;
using Evdavik.Services;

namespace RiskExport
{
    internal static class Normalizer
    {
        /// <summary>
        /// For example, the title "Fire: Stock" with the field title "Fire" gives "Stock", because
        /// spaces and colons after the prefix are trimmed; a title without the prefix is returned
        /// unchanged.
        /// </summary>
        public static string StripFieldTitle(this string title, string fieldTitle)
        {
            var stripped = fieldTitle;
            return title.StartsWith(stripped)
                ? title.Remove(0, stripped.Length).TrimStart(new[] { ' ', ':' })
                : title;
        }

        public static string GetCategoryTitle(Risiko r) => Central.Instance.Catalog().RisikoKategorien()
            .RKategorie(r.cat)
            ?.bezeichnung ?? string.Empty;

        public static string GetFieldTitle(Risiko r) => Central.Instance.Catalog().RisikoKategorien()
                .RKategorie(r.cat)
                ?.risikofelder.Where(f => f.id == r.feld)
                .Select(f => f.bezeichnung)
                .SingleOrDefault()
            ?? string.Empty;

        /// <summary>
        /// Returns the matched field's id, which equals r.feld, or an empty string when the
        /// category or field is not found.
        /// </summary>
        public static string GetFieldSortOrder(Risiko r) => Central.Instance.Catalog().RisikoKategorien()
                .RKategorie(r.cat)
                ?.risikofelder.Where(f => f.id == r.feld)
                .Select(f => f.id)
                .SingleOrDefault()
            ?? string.Empty;
    }
}
