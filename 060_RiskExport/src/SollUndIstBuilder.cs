/*
 * Turns the risk legend of a document into the grouped target-versus-actual comparison table for
 * the export. PrepareSollUndIstData walks the legend rows and drops risks of unexported categories
 * and unassessed rows. It nests what remains as category groups, then field elements, then risk
 * rows. RenderHeadline supplies each element's column headers and RenderData each row's four
 * cells. The wording of target, actual and comparison values comes from the delegates passed in,
 * so the builder holds no such text itself.
 */
using System.Collections.Generic;
using System.Linq;
using norlebex.Risiken;
using norlebex.Risiken.Options;
using teldarel.data;
using RiskExport.Model;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Services;

namespace RiskExport
{
    internal static class SollUndIstBuilder
    {
        /// <summary>
        /// Formatters supplied by the caller decide the wording of the actual, target and
        /// comparison cells; WordExport passes display-text extension methods.
        /// </summary>
        public delegate string IstToText(VersicherungIst value);

        public delegate string SollToText(VersicherungSoll value);

        public delegate string VergleichToText(VersicherungSollIstVergleich value);

        public static SollUndIst PrepareSollUndIstData(SollToText sollToText, IstToText istToText, VergleichToText vergleichToText, Localize localize,
                                                       RiskExportSettings settings, IDocument document)
        {
            // Comparison values in this set still produce rows, but RenderData blanks their
            // comparison cell and reports them as NichtBeurteilt.
            var excluded = new HashSet<VersicherungSollIstVergleich>(settings.ExcludedComparisons());
            // Groups are ordered by category sign, elements by the field sort order from
            // Normalizer, and rows by catnr. Both group keys are anonymous types, so two
            // categories with the same name but a different sign become separate groups. The
            // NichtBeurteilt filter runs after CloneWithMassnahmen, so it applies to what that
            // expansion yields.
            return new SollUndIst
            {
                Title = localize("Versicherung.SollIstVergleich.Headline"),
                Groups = new Legende(new RDoc(document)).legende
                    .Where(FilterExcludeRisikos(settings))
                    .SelectMany(l => l.CloneWithMassnahmen(false))
                    .Where(l => l.VersicherungSollIstVergleich != VersicherungSollIstVergleich.NichtBeurteilt)
                    .GroupBy(l => new {Title = l.kategorie.bezeichnung, SortOrder = l.kategorie.sign})
                    .OrderBy(og => og.Key.SortOrder)
                    .Select(og => new SollUndIstGroup
                    {
                        Title = og.Key.Title,
                        Elements = og.GroupBy(l => new {Title = Normalizer.GetFieldTitle(l.risk), SortOrder = Normalizer.GetFieldSortOrder(l.risk)})
                            .OrderBy(g => g.Key.SortOrder)
                            .Select(g => new SollUndIstElement
                            {
                                Title = RenderHeadline(localize, g.Key.Title),
                                Rows = g.OrderBy(r => r.risk.catnr)
                                    .Select(r => RenderData(sollToText, istToText, vergleichToText, excluded, r))
                                    .ToArray()
                            })
                            .ToArray()
                    })
                    .Where(og => og.Elements.Any())
                    .ToArray()
            };
        }

        /// <summary>
        /// Builds the predicate once, so the excluded category signs are hashed a single time. A
        /// risk is kept when the sign of its category, looked up in the catalog through risk.cat,
        /// is not in the setting list. An unknown category gives a null sign, which a
        /// HashSet&lt;string&gt; lookup accepts, so such risks are kept unless the list holds a
        /// null entry.
        /// </summary>
        private static System.Func<RisikoLegende, bool> FilterExcludeRisikos(RiskExportSettings settings)
        {
            var notExportedKategories = new HashSet<string>(settings.NotExportedRisikoKategorien);
            return l => !notExportedKategories.Contains(Central.Instance.Catalog().RisikoKategorien().RKategorie(l.risk.cat)?.sign);
        }

        /// <summary>
        /// Builds the element's header row: the field title followed by the localized target,
        /// actual and comparison labels, matching the four cells of RenderData.
        /// </summary>
        private static SollUndIstHeadline RenderHeadline(Localize localize, string title)
        {
            return new SollUndIstHeadline
            {
                Cells = new[]
                        {
                            title,
                            localize("Risikexport.Versicherung.Soll"),
                            localize("Risikexport.Versicherung.Ist"),
                            localize("Risikoreport.Versicherung.SollIstVergleich")
                        }
            };
        }

        private static SollUndIstData RenderData(SollToText sollToText, IstToText istToText, VergleichToText vergleichToText, HashSet<VersicherungSollIstVergleich> excluded,
                                                 RisikoLegende risikoLegende)
        {
            // Finds the name of the risk's field within its category; SingleOrDefault yields null
            // when no field matches and throws if more than one field has that id.
            var riskField = risikoLegende.kategorie
                .risikofelder.Where(y => y.id == risikoLegende.risk.feld)
                .Select(y => y.bezeichnung)
                .SingleOrDefault();
            // With a known field, Normalizer strips the field title from the risk name; otherwise
            // the risk's full name is used.
            var riskTitle = riskField == null ? risikoLegende.risk.bezeichnung() : Normalizer.StripFieldTitle(risikoLegende.risk.bezeichnung(), riskField);
            // For an excluded comparison the cell is empty and Comparison becomes NichtBeurteilt,
            // so anything reading Comparison treats the row as unassessed.
            return new SollUndIstData
            {
                Cells = new[]
                        {
                            riskTitle,
                            sollToText(risikoLegende.VersicherungSoll),
                            istToText(risikoLegende.VersicherungIst),
                            excluded.Contains(risikoLegende.VersicherungSollIstVergleich)
                                ? string.Empty
                                : vergleichToText(risikoLegende.VersicherungSollIstVergleich)
                        },
                Comparison = excluded.Contains(risikoLegende.VersicherungSollIstVergleich)
                                 ? VersicherungSollIstVergleich.NichtBeurteilt
                                 : risikoLegende.VersicherungSollIstVergleich
            };
        }
    }
}
