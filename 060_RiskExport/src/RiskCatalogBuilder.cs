/*
 * Builds a nested risk catalog from a document's risk inventory. Risks are filtered, grouped by
 * category title, then grouped by field title, and each risk is rendered with its damage-scenario
 * evaluations, its first preventive measure and an insurance savings calculation.
 * PrepareVerboseRiskAnalysisData is the entry point, and the other methods are called top-down.
 * The localize delegate, settings, currency, insurance list and the inventory's scenario sort
 * order are passed down unchanged. Each risk's scenarios are sorted once, and both the evaluation
 * labels and the scenario used for savings depend on that sorted order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.Risiken.data;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Services;
using norlebex.Risiken.Options;
using teldarel.data;
using RiskExport.Model;

namespace RiskExport;

static class RiskCatalogBuilder
{
    /// <summary>
    /// Currency, inventory and insurances are read from the document once. Both filters run before
    /// grouping, so a category whose risks are all filtered out produces no group.
    /// </summary>
    internal static RiskCatalog PrepareVerboseRiskAnalysisData( Localize localize, RiskExportSettings settings, IDocument document )
    {
        var currency = document.Currency();
        var inventar = document.Risikoinventar();
        var versicherungen = document.Versicherungen();
        var result = new RiskCatalog
        {
            Groups = ( from risiko in inventar.Risiken
                           .Where( FilterExcludedRisikos( settings ) ).Where( FilterRiskWithoutMeasures( settings ) )
                       group risiko by Normalizer.GetCategoryTitle( risiko )
                       into g
                       select RenderRiskAnalysisGroup( localize, settings, currency, versicherungen.items, g.Key, inventar.ScenarioSortOrder,  g ) )
                     .ToArray()
        };
        return result;
    }

    /// <summary>
    /// The exclusion set is built once per call. The returned predicate looks up each risk's
    /// category in the central catalog and drops the risk when that category's sign is in the set.
    /// An unknown category gives a null sign, which is kept unless the exclusion list itself
    /// contains null.
    /// </summary>
    static Func<Risiko, bool> FilterExcludedRisikos( RiskExportSettings settings )
    {
        var excluded = new HashSet<string>(settings.NotExportedRisikoKategorien);
        return r => !excluded.Contains( Central.Instance.Catalog().RisikoKategorien().RKategorie( r.cat )?.sign );
    }

    /// <summary>
    /// With SkipEmptyRisks off, every risk passes. Otherwise a risk is kept only if it has at least
    /// one preventive measure, or a damage scenario with positive frequency and a non-empty
    /// distribution. The == true comparisons treat null lists as empty.
    /// </summary>
    static Func<Risiko, bool> FilterRiskWithoutMeasures( RiskExportSettings settings )
        => !settings.SkipEmptyRisks
                ? r => true
                : r => r.praeventiv?.list?.Any() == true || r.schaeden?.Any( s => s.haeufigkeit > 0  && !s.VerteilungsParameter.IsEmpty() ) == true;

    /// <summary>
    /// Groups one category's risks by field title; LINQ grouping keeps keys in order of first
    /// appearance.
    /// </summary>
    static RiskAnalysisGroup RenderRiskAnalysisGroup(
        Localize localize,
        RiskExportSettings settings,
        INumberConvertible<double> currency,
        Versicherung[] versicherungen,
        string title,
        SortOrder sortOrder,
        IEnumerable<Risiko> risikos )
    {
        var result = new RiskAnalysisGroup
        {
            Title = title,
            Elements = ( from risiko in risikos
                       group risiko by Normalizer.GetFieldTitle( risiko ) into g
                       select RenderRiskAnalysis( localize, settings, currency, versicherungen, g.Key, sortOrder, g )
                     ).ToArray()
        };
        return result;
    }

    /// <summary>
    /// The field title is handed to RenderRisk so it can be stripped from each risk's own title.
    /// </summary>
    static RiskAnalysis RenderRiskAnalysis(
        Localize localize,
        RiskExportSettings settings,
        INumberConvertible<double> currency,
        Versicherung[] versicherungen,
        string title,
        SortOrder sortOrder,
        IEnumerable<Risiko> risikos )
    {
        var result = new RiskAnalysis
        {
            Title = title,
            Risks = (from risiko in risikos select RenderRisk( localize, settings, currency, versicherungen, title, sortOrder, risiko )).ToArray()
        };
        return result;
    }

    static Risk RenderRisk(
        Localize localize,
        RiskExportSettings settings,
        INumberConvertible<double> currency,
        Versicherung[] versicherungen,
        string fieldTitle,
        SortOrder sortOrder,
        Risiko risiko )
    {
        // Sorting a new array leaves the risk's own collection untouched. Array.Sort uses
        // Schaden's default comparison, giving ascending order, which is reversed when the
        // inventory asks for descending.
        var schaeden = risiko.schaeden.ToArray();
        Array.Sort( schaeden );
        if( sortOrder == SortOrder.Descending )
        {
            Array.Reverse( schaeden );
        }
        // AdditionalDescription is null when the setting is off, and null description texts are
        // rendered as empty strings.
        var result = new Risk
        {
            Title = Normalizer.StripFieldTitle( risiko.bezeichnung(), fieldTitle ),
            Description = new TitledParagraph { Title = localize("Id.Risiko.AllgemeineBeschreibung"), Content = risiko.Risikobeschreibung ?? string.Empty },
            AdditionalDescription = !settings.ExportRiskAdditionalDescription
                ? null
                : new TitledParagraph { Title = localize("Id.Risiko.IndividuelleBeschreibung"), Content = risiko.RisikoIndividuelleBeschreibung ?? string.Empty },
            RiskEvaluations = RenderRiskEvaluations(localize, currency, schaeden, sortOrder),
            Measure = RenderMeasure(localize, risiko.praeventiv, settings),
            Savings = RenderSavings(localize, currency, versicherungen, schaeden, risiko.praeventiv, sortOrder),
        };
        return result;
    }

    /// <summary>
    /// Returns null when there are no scenarios. Labels follow ascending rank, not array position:
    /// with descending order and three scenarios, position 0 gets index 2 ("Sz.Big"). A fourth
    /// scenario makes GetEvaluationTitle throw.
    /// </summary>
    static RiskEvaluations RenderRiskEvaluations( Localize localize, INumberConvertible<double> currency, Schaden[] schaeden, SortOrder sortOrder ) => schaeden.Any() == false
            ? null
            : new RiskEvaluations
            {
                Title = localize("Risikoreport.Risikobewertung"),
                Evaluations = schaeden.Select( ( s, i ) => new RiskEvaluation
                                {
                                    Title = GetEvaluationTitle( localize, sortOrder == SortOrder.Descending ? schaeden.Length - i - 1 : i ),
                                    Occurence = RenderOccurence( localize, s ),
                                    Damage = s.VerteilungsParameter.Description( currency )
                                } ).ToArray()
            };

    /// <summary>
    /// Only the first preventive measure is shown, and a null or empty list yields no measure.
    /// Empty status and effect texts can be replaced by localized unknown texts via TextOrUnknown.
    /// </summary>
    static Measure RenderMeasure( Localize localize, PraeventiveMassnahmen massnahmen, RiskExportSettings settings ) => massnahmen.list?.FirstOrDefault() is PraeventiveMassnahme m
            ? new Measure
            {
                Title = localize("Risikoreport.Massnahme"),
                Kind = new( localize("Massnahmen.Art.Report"), m.arttext() ),
                Status = new( localize("Massnahmen.Status"), TextOrUnknown( localize, m.statustext( true ), settings.ShowUnknownForEmptyIstSoll, "massnahme.versicherungist.leer" ) ),
                Description = new( localize("Risikoreport.Beschreibung"), TextOrUnknown( localize, m.wirkungsweisetext( true ), settings.ShowUnknownForEmptyIstSoll, "massnahme.versicherungsoll.leer" ) ),
            }
            : null;

    /// <summary>
    /// The localized key is used only when the flag is set and the text is null or empty. Otherwise
    /// the text is returned as is, which may be null.
    /// </summary>
    static string TextOrUnknown( Localize localize, string statustext, bool showUnknownForEmptyIstSoll, string unknownKey ) 
        => showUnknownForEmptyIstSoll && string.IsNullOrEmpty( statustext ) ? localize(unknownKey) : statustext;

    static Savings RenderSavings(
        Localize localize,
        INumberConvertible<double> currency,
        Versicherung[] versicherungen,
        Schaden[] schaeden,
        PraeventiveMassnahmen praeventiv,
        SortOrder sortOrder )
    {
        // Insurance measures are those whose Art equals MassnahmenArt.Versicherung. Insurances are
        // then matched to them by comparing vid with the measure's versicherung.
        var versicherungsMassnahmen = praeventiv.list?.Where( m => m.Art == (int)MassnahmenArt.Versicherung ).ToArray() ?? [];
        var versicherungsrelevanteVersicherungen = versicherungen.Where( v => versicherungsMassnahmen.Any( m => m.versicherung == v.vid ) ).ToArray();
        // Returns null when no insurance is tied to this risk's measures.
        if( versicherungsrelevanteVersicherungen.Length == 0 )
        {
            return null;
        }

        // Selects the largest scenario after sorting: the last one in ascending order, the first
        // one in descending order.
        var schaden = sortOrder == SortOrder.Descending ? schaeden.FirstOrDefault() : schaeden.LastOrDefault();
        if( schaden is null )
        {
            return null;
        }

        var risikoKosten = schaden.erwartungswert;
        var versicherungsKosten = versicherungsrelevanteVersicherungen.Sum( v => v.praemieSng );
        var selbstbehalt = versicherungsrelevanteVersicherungen.Sum( v => v.SelbstbehaltSng );
        // For example, an expected cost of 10,000 minus a 3,000 premium and a 1,000 deductible
        // gives a saving of 6,000.
        var ersparnis = risikoKosten - versicherungsKosten - selbstbehalt;
        var result = new Savings
        {
            Title = localize("Risikoexport.Ersparnis"),
            MaximumDamage = new TitledParagraph { Title = localize("Risikoexport.Höchstschaden"), Content = currency.Format(schaden.VerteilungsParameter.Erwartungswert()) },
            Occurence = new TitledParagraph { Title = localize("Risikoexport.Eintrittswahrscheinlichkeit"), Content = $"{1 / schaden.haeufigkeit:0.###} {localize("Szenario.Jahre")}" },
            Damage = new TitledParagraph { Title = localize("Risikoexport.Risikokosten"), Content = currency.Format(risikoKosten) },
            InsuranceCost = new TitledParagraph { Title = localize("Risikoexport.Versicherungskosten"), Content = currency.Format(versicherungsKosten) },
            OwnRisk = new TitledParagraph { Title = localize("Risikoexport.Selbstbeteiligung"), Content = currency.Format(selbstbehalt) },
            Saving = new TitledParagraph { Title = localize("Risikoexport.ErsparnisRisikokosten"), Content = currency.Format(ersparnis) },
            Recommendation = new TitledParagraph
            {
                Title = localize("Risikoexport.Handlungsempfehlung"),
                Content = string.Format( localize(ersparnis < 0 ? "Risikoexport.Handlungsempfehlung.Kündigung.Inhalt" : "Risikoexport.Handlungsempfehlung.Abschluss.Inhalt"), currency.Format(ersparnis) )
            }
        };
        return result;
    }

    /// <summary>
    /// A frequency of 0.25 gives "every 4 years" and a probability of 25 formatted into the
    /// probability template, joined by a slash.
    /// </summary>
    static string RenderOccurence( Localize localize, Schaden schaden )
    {
        var f = LocalizedText( localize, "frequency", 1 / schaden.haeufigkeit );
        var p = LocalizedText( localize, "probability", 100 * schaden.haeufigkeit );
        return $"{f} / {p}";
    }

    /// <summary>
    /// Maps ranks 0 to 2 to the small, middle and big labels; any other index throws
    /// ArgumentOutOfRangeException.
    /// </summary>
    static string GetEvaluationTitle( Localize localize, int index ) => index switch
    {
        0 => localize("Sz.Small"),
        1 => localize("Sz.Middle"),
        2 => localize("Sz.Big"),
        _ => throw new ArgumentOutOfRangeException(nameof(index), index, string.Empty),
    };
    
    /// <summary>
    /// Frequency prints up to three decimals inside the "every … years" text. Probability prints up
    /// to two decimals into its localized template. Unknown ids throw.
    /// </summary>
    static string LocalizedText(Localize localize, string id, double value) => id switch
    {
        "frequency" => $"{localize("Szenario.Every")} {value:0.###} {localize("Szenario.Jahre")}",
        "probability" => string.Format( localize("Risikoreport.Wahrscheinlichkeit"), value.ToString("0.##") ),
        _ => throw new ArgumentOutOfRangeException(nameof(id), id, string.Empty)
    };
}
