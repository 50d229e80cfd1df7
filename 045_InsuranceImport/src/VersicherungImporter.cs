/*
 * Writes imported insurance rows into a document's Versicherung list. Each row is mapped on its
 * own, with its category found by matching Deckungsumfang against the policen of the known
 * categories. A failing row is collected instead of stopping the import, and all mapping is done
 * before the document's list is changed. The caller gets back the collected failures, or null when
 * every row mapped.
 */
using teldarel.data;
using Evdavik.Documents;
using Evdavik.Services;
using Evdavik.ExcImport;
using System;
using System.Linq;

namespace InsuranceImport
{
    internal static class VersicherungImporter
    {
        public static AggregateException Import(Insurance[] insurances, IDocument document, ImportMode mode)
        {
            // The lookup yields the index of the one category listing the given police; the
            // category list is read each time it is called.
            Func<string, int> lookup = p => KategorieByPolice(norlebex.Risiken.Versicherung.VersicherungExtension.versicherungskategorien.items, p).index;

            var result = insurances
                .Select(i =>
                {
                    // Pairs each row with either its result or its exception, so one bad row does
                    // not stop the others.
                    try { return Tuple.Create(Map(lookup, i), (Exception)null); }
                    catch (Exception ex) { return Tuple.Create((Versicherung)null, ex); }
                })
                .ToArray();

            var versicherungen = document.Versicherungen();
            // Overwrite clears the list even if every row failed. Example: three rows, one with an
            // unknown Deckungsumfang, leave two entries and return an AggregateException holding
            // one exception.
            if (mode == ImportMode.Overwrite) versicherungen.Clear();

            foreach (var v in result.Where(t => t.Item1 != null).Select(t => t.Item1)) versicherungen.Add(v);

            var exceptions = result.Where(t => t.Item2 != null).Select(t => t.Item2).ToArray();
            if(exceptions.Length > 0)
                return new AggregateException(exceptions);
            return null;
        }

        public static teldarel.data.Versicherungskategorie KategorieByPolice(teldarel.data.Versicherungskategorie[] kategorien, string police)
        {
            // A police must be listed by exactly one category; zero or several matches throw.
            var matching = kategorien.Where(k => k.policen.Contains(police)).ToArray();
            if (matching.Length == 0) throw new InvalidOperationException($"No category with police {police} exists");
            if (matching.Length > 1) throw new InvalidOperationException($"Multiple categories with police {police} exist");

            return matching[0];
        }

        /// <summary>
        /// Deckungsumfang serves both as the stored police and as the key for the category; a
        /// failed lookup throws out of Map.
        /// </summary>
        public static Versicherung Map(Func<string, int> policeToCategoryIndex, Insurance insurance) => new Versicherung
        {
            kategorie = policeToCategoryIndex(insurance.Deckungsumfang),
            police = insurance.Deckungsumfang,
            DeckungssummeSng = insurance.Versicherungssumme,
            SelbstbehaltSng = insurance.Selbstbehalt,
            HoechstentschaedigungSng = insurance.Höchstentschädigung,
            praemieSng = insurance.Prämie,
            gesellschaft = insurance.Versicherer,
            scheinnr = insurance.VersicherungsNummer,
            beginn = insurance.Beginn,
            ende = insurance.Ende,
            besonderheiten = insurance.Besonderheiten
        };        
    }
}
