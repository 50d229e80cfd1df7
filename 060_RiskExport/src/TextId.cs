/*
 * Supplies the key strings that a Localize callback turns into text. Localize is a delegate from
 * id to string, so any method or lambda with that shape can serve, and what it returns for an
 * unknown id is up to that method. TextId groups the keys by report area: the Soll/Ist comparison,
 * risk description and evaluation, measures, summary texts, the relevance scale, report options
 * and savings. Because they are const, each value is compiled into every call site that uses it.
 */
namespace RiskExport
{
    internal delegate string Localize(string id);

    internal static class TextId
    {
        public const string ZusammenfassungText = "Vers.SollIstVergleich.Zusammenfassung.Text";
        public const string SollIstVergleichHeadline = "Versicherung.SollIstVergleich.Headline";

        public const string Soll = "Risikexport.Versicherung.Soll";
        public const string Ist = "Risikexport.Versicherung.Ist";

        public const string SollIstVergleich = "Risikoreport.Versicherung.SollIstVergleich";

        /// <summary>
        /// The names of these two keys line up with Risk.Description and Risk.AdditionalDescription
        /// in the model.
        /// </summary>
        public const string RiskDescriptionTitle = "Id.Risiko.AllgemeineBeschreibung";
        public const string RiskAdditionalDescriptionTitle = "Id.Risiko.IndividuelleBeschreibung";

        public const string RiskEvaluationTitle = "Risikoreport.Risikobewertung";
        public const string RiskMeasureTitle = "Risikoreport.Massnahme";

        public const string RiskMeasureKindTitle = "Massnahmen.Art.Report";
        public const string RiskMeasureStateTitle = "Massnahmen.Status";
        public const string RiskMeasureDescriptionTitle = "Risikoreport.Beschreibung";

        /// <summary>
        /// Paired keys for the not-existing and existing evaluation states.
        /// </summary>
        public const string RiskEvaluationStateNotExisting = "Risikoreport.nichtvorhanden";
        public const string RiskEvaluationStateExisting = "Risikoreport.vorhanden";

        /// <summary>
        /// Three damage-level keys, from Small to Big, followed by the three occurrence keys.
        /// </summary>
        public const string RiskEvaluationDamageSmall = "Sz.Small";
        public const string RiskEvaluationDamageMiddle = "Sz.Middle";
        public const string RiskEvaluationDamageBig = "Sz.Big";

        public const string RiskEvaluationOccurenceAll = "Szenario.Every";
        public const string RiskEvaluationOccurenceYears = "Szenario.Jahre";
        public const string RiskEvaluationOccurenceProbability = "Risikoreport.Wahrscheinlichkeit";

        /// <summary>
        /// The identifiers and key strings here contain umlauts, which C# accepts; the strings are
        /// passed on exactly as written, so any lookup must hold the same characters.
        /// </summary>
        public const string ExportSollIstVergleichSonst = "Massnahme.VersicherungSollIstVergl.SonstExport";
        public const string ExportSollIstSummarySonst = "Massnahme.VersicherungSollIstVergl.SonstExportText";
        public const string ExportSollIstSummaryÜbereinstimmung = "Massnahme.VersicherungSollIstVergl.ÜbereinstimmungText";
        public const string ExportSollIstSummaryRisikokostenPrüfen = "Massnahme.VersicherungSollIstVergl.RisikokostenPrüfenText";
        public const string ExportSollIstSummaryZukünftig = "Massnahme.VersicherungSollIstVergl.ZukünftigÜberversicherungText";
        public const string ExportSollIstSummaryAkuteDeckungslücke = "Massnahme.VersicherungSollIstVergl.AkuteDeckungslückeText";
        public const string ExportSollIstSummaryAkuteÜberversicherung = "Massnahme.VersicherungSollIstVergl.AkuteÜberversicherungText";
        public const string ExportSollIstSummaryAktuelleDeckungslücke = "Massnahme.VersicherungSollIstVergl.AktuelleDeckungslückeText";

        /// <summary>
        /// Relevance scale keys, including separate unit keys for percent and currency.
        /// </summary>
        public const string RelevanzskalaBasisgroesse = "Relevanzskala.Basisgroesse";
        public const string RelevanzskalaRelevanz = "Relevanzskala.Relevanz";
        public const string RelevanzskalaPercent = "Relevanzskala.percent";
        public const string RelevanzskalaCurrency = "Relevanzskala.currency";
        public const string RelevanzskalaAuspraegung = "Relevanzskala.Auspraegung";
        public const string RelevanzskalaBis = "Relevanzskala.bis";

        /// <summary>
        /// Five keys that share the Einstellungen.Risikobericht id prefix.
        /// </summary>
        public const string OptionsRisikobericht = "Einstellungen.Risikobericht.Reiter";
        public const string OptionsRisikokategorien = "Einstellungen.Risikobericht.Risikokategorien";
        public const string OptionsZusammenfassungSollIstVergleich = "Einstellungen.Risikobericht.ZusammenfassungSollIstVergleich";
        public const string OptionsIndividuelleBeschreibungExportieren = "Einstellungen.Risikobericht.IndividuelleBeschreibungExportieren";
        public const string OptionsLeereRisikenNichtExportieren = "Einstellungen.Risikobericht.LeereRisikenNichtExportieren";

        /// <summary>
        /// These title keys have names that line up with the fields of the Savings model. The last
        /// two keys are content texts for the recommendation rather than titles.
        /// </summary>
        public const string RiskSavingsTitle = "Risikoexport.Ersparnis";
        public const string RiskSavingsMaxDamageTitle = "Risikoexport.Höchstschaden";
        public const string RiskSavingsOccuranceTitle = "Risikoexport.Eintrittswahrscheinlichkeit";
        public const string RiskSavingsDamageTitle = "Risikoexport.Risikokosten";
        public const string RiskSavingsInsuranceCostTitle = "Risikoexport.Versicherungskosten";
        public const string RiskSavingsOwnRiskTitle = "Risikoexport.Selbstbeteiligung";
        public const string RiskSavingsSavingsTitle = "Risikoexport.ErsparnisRisikokosten";
        public const string RiskSavingsRecommendationTitle = "Risikoexport.Handlungsempfehlung";
        public const string RiskSavingsRecommendationTerminatoinContent = "Risikoexport.Handlungsempfehlung.Kündigung.Inhalt";
        public const string RiskSavingsRecommendationAcquisitionContent = "Risikoexport.Handlungsempfehlung.Abschluss.Inhalt";
    }
}
