/*
 * Turns VersicherungSollIstVergleich values into export texts. Match is an exhaustive switch that
 * runs exactly one of seven callbacks, one per enum member, and throws
 * InvalidEnumArgumentException for any other numeric value. Both text helpers go through Match, so
 * only the chosen text is looked up. DebuggerStepThrough makes the debugger step over these
 * methods.
 */
using Evdavik;
using Evdavik.Services;
using norlebex.Risiken;
using System;
using System.ComponentModel;
using System.Diagnostics;
using teldarel.data;

namespace RiskExport
{
    internal static class SollUndIstVergleichExtensions
    {
        [DebuggerStepThrough]
        public static T Match<T>(
            this VersicherungSollIstVergleich vergleich,
            Func<T> onLeer,
            Func<T> onÜbereinstimmung,
            Func<T> onRisikokostenPrüfen,
            Func<T> onZukünftigeÜberdeckung,
            Func<T> onDeckungslücke,
            Func<T> onÜberversicherung,
            Func<T> onAktuelleDeckungslücke) =>
            vergleich switch
            {
                VersicherungSollIstVergleich.Leer => onLeer(),
                VersicherungSollIstVergleich.Übereinstimmung => onÜbereinstimmung(),
                VersicherungSollIstVergleich.RisikokostenPrüfen => onRisikokostenPrüfen(),
                VersicherungSollIstVergleich.ZukünftigeÜberdeckung => onZukünftigeÜberdeckung(),
                VersicherungSollIstVergleich.Deckungslücke => onDeckungslücke(),
                VersicherungSollIstVergleich.Überversicherung => onÜberversicherung(),
                VersicherungSollIstVergleich.AktuelleDeckungslücke => onAktuelleDeckungslücke(),
                _ => throw new InvalidEnumArgumentException(nameof(vergleich), (int)vergleich, typeof(VersicherungSollIstVergleich))
            };

        /// <summary>
        /// Leer gets a dedicated export translation; every other value uses its DisplayText.
        /// </summary>
        [DebuggerStepThrough]
        public static string ExportDisplayText(this VersicherungSollIstVergleich value) =>
            value.Match(
                () => Central.Instance.Translator()["Massnahme.VersicherungSollIstVergl.SonstExport"],
                () => value.DisplayText(),
                () => value.DisplayText(),
                () => value.DisplayText(),
                () => value.DisplayText(),
                () => value.DisplayText(),
                () => value.DisplayText());

        /// <summary>
        /// Each value has its own translation key, and the key names do not always follow the
        /// member names: Deckungslücke maps to AkuteDeckungslückeText and Überversicherung to
        /// AkuteÜberversicherungText.
        /// </summary>
        [DebuggerStepThrough]
        public static string ExportSummaryText(this VersicherungSollIstVergleich value) =>
            value.Match(
                () => Central.Instance.Translator()["Massnahme.VersicherungSollIstVergl.SonstExportText"],
                () => Central.Instance.Translator()["Massnahme.VersicherungSollIstVergl.ÜbereinstimmungText"],
                () => Central.Instance.Translator()["Massnahme.VersicherungSollIstVergl.RisikokostenPrüfenText"],
                () => Central.Instance.Translator()["Massnahme.VersicherungSollIstVergl.ZukünftigÜberversicherungText"],
                () => Central.Instance.Translator()["Massnahme.VersicherungSollIstVergl.AkuteDeckungslückeText"],
                () => Central.Instance.Translator()["Massnahme.VersicherungSollIstVergl.AkuteÜberversicherungText"],
                () => Central.Instance.Translator()["Massnahme.VersicherungSollIstVergl.AktuelleDeckungslückeText"]);
    }
}
