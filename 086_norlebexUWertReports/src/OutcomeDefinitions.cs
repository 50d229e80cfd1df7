/*
 * Builds one shared registry that maps each outcome id to how it is shown in a report: a label,
 * optional symbol markup, a format string or named number style, flags, and optional callbacks
 * that compute text from the outcome's supporting values. The static instance fills its dictionary
 * once, in the constructor, through Add. OutcomeLine looks up its id here when it is constructed
 * and reads these settings again when it renders a table row. Flags control how text is handled:
 * labelformat fills {0} placeholders from supporting values, and the *formula flags send the text
 * through the formula parser instead of plain text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Evdavik;
using Evdavik.Formatting;
using Evdavik.Aggr;
using static Evdavik.Central;
using Evdavik.Services;
using Evdavik.TimeSeries;

namespace norlebex.UWert.Reports
{
    /// <summary>
    /// Holds only configuration data and does no calculation; every value is computed elsewhere and
    /// arrives through SequelOutcome.
    /// </summary>
    public class OutcomeDefinitions
    {
        /// <summary>
        /// The field initializer builds the registry when the type is first used, so all the label
        /// lookups in the constructor run at that point. Any exception thrown there surfaces as a
        /// TypeInitializationException on every later access to the type. The constructor is
        /// public, so a separately built instance gets its own dictionary, but OutcomeLine reads
        /// only this one.
        /// </summary>
        private static OutcomeDefinitions m_Instance = new OutcomeDefinitions();
        public static OutcomeDefinitions Instance { get { return m_Instance; } }

        /// <summary>
        /// The dictionary is readonly but still mutable, so entries can be added to the shared
        /// instance after construction through Add or the dictionary itself.
        /// </summary>
        public readonly Dictionary<string,OutcomeCharacteristics> outcome;
        public OutcomeDefinitions()
        {
            // The comparer makes lookups case-insensitive, so "Stichtag" finds the "stichtag"
            // entry. It also means two ids that differ only in case would collide in Add.
            outcome = new Dictionary<string, OutcomeCharacteristics>(StringComparer.InvariantCultureIgnoreCase);
            
            // The short date pattern is read from the current culture once, when the registry is
            // built, and later culture changes do not update it. Because it is a format string, a
            // DateTime value is rendered through IFormattable.ToString with this pattern.
            Add(new OutcomeCharacteristics() { id = "stichtag", label = "Bewertungsstichtag", formatstring = DateTimeFormatInfo.CurrentInfo.ShortDatePattern });
            // No format string is set, so a double value falls through to the formatname switch in
            // OutcomeLine.FillRow. That switch uses the currency format the caller passes to
            // FillRow.
            Add(new OutcomeCharacteristics() { id = "FunSzB", label = "Fundamentaler Unternehmenswert mit Steuereffekten zum Bewertungsstichtag", formatname = numberstyle.currency });
            // symbolformula makes the symbol markup go through the formula parser into a
            // FormulaCell, so the offset, base and super tags are laid out rather than printed
            // literally.
            Add(new OutcomeCharacteristics() { id = "gewKK", label = "gewichteter Kapitalkostensatz", symbol = "<offset><base>k</base><super>rA</super></offset>", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });
            // labelformat fills {0} from the outcome's supporting values with string.Format. For
            // example, if the first supporting value is "A", the label becomes "Kumulierte
            // Ausfallwahrscheinlichkeit A bis TV".
            Add(new OutcomeCharacteristics() { id = "KumAusfallBisTV", label = "Kumulierte Ausfallwahrscheinlichkeit {0} bis TV", formatstring = "0.0%", flags = OutcomeFlags.labelformat });
            Add(new OutcomeCharacteristics() { id = "DJAusfallBisTV", label = "Durchschnittliche jährliche Ausfallwahrscheinlichkeit bis TV", formatstring = "0.0%" });
            // With no format string, symbol or flags, the value is rendered with ToString, and the
            // symbol cell stays empty.
            Add(new OutcomeCharacteristics() { id = "angemessenesRating", label = "angemessenes Rating" });
            Add(new OutcomeCharacteristics() { id = "RealisierbarerMarktpreis", label = "Realisierbarer Marktpreis", formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "AbsoluterPreisWertDifferenz", label = "Absoluter Preis / Wert Differenz", formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "RelativerPreisWertDifferenz", label = "Relativer Preis / Wert Differenz", formatstring = "0.0%" });
            Add(new OutcomeCharacteristics() { id = "EnterpriseValue", label = "Enterprise Value", symbol = "EV", formatname = numberstyle.currency });
            // The multiple style maps to the unitless number format in FillRow, so the ratio is
            // shown without a currency unit.
            Add(new OutcomeCharacteristics() { id = "EnterpriseValueEBIT", label = "Enterprise Value/EBIT", symbol = "EV/EBIT", formatname = numberstyle.multiple });
            Add(new OutcomeCharacteristics() { id = "EnterpriseValueEBITDA", label = "Enterprise Value/EBITDA", symbol = "EV/EBITDA", formatname = numberstyle.multiple });
            Add(new OutcomeCharacteristics() { id = "RLZ", label = "Risikoloser Zins (Barwertäquivalent nominal)", symbol = "<offset><base>r</base><sub>f</sub></offset>", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "RenditeMarktportfolio", label = "Erwartete Marktrendite", symbol = "<offset><base><tilde>r</tilde></base><sub>M</sub><super>e</super></offset>", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "DevMR", label = "Standardabweichung der Marktrendite", symbol = "<symbol>sigma</symbol>(<offset><base><tilde>r</tilde></base><sub>M</sub></offset>)", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });
            // This entry has no fixed label. flabel builds one from supportingvalues[0], cast to
            // RisikomassTyp, and supportingvalues[1], a double level shown as "0.#%". For example,
            // 0.95 becomes "95%" and 0.125 becomes "12.5%" in the current culture. labelformula
            // sends the result through the formula parser.
            Add(new OutcomeCharacteristics() { id = "MarktportfolioeinesJahres", symbol = "<offset><base><tilde>r</tilde></base><sub>M</sub><super>R,p</super></offset>", formatstring = "0.0%", flags = OutcomeFlags.labelformula|OutcomeFlags.symbolformula, flabel = x=>Risikomass.CreateRisikomass((RisikomassTyp)x.supportingvalues[0]).Description(Investigator.DescriptionType.@short,"Marktportfolio eines Jahres",((double)x.supportingvalues[1]).ToString("0.#%")) });

            // The flag sends even a one-letter symbol through the parser, so it is set the same
            // way as the indexed symbols.
            Add(new OutcomeCharacteristics() { id = "Ergebnisposition", label = "Ergebnisposition", symbol = "E", flags = OutcomeFlags.symbolformula });
            // FillRow does not read this description; the description cell of OutcomeLine4 comes
            // from the line itself.
            Add(new OutcomeCharacteristics() { id = "ZahlungNachSteuer", label = "Zahlung nach Steuer", symbol = "<offset><base>Z</base><sub>t</sub></offset>", description = "E*(1-s)*(1-s0)*(1-s(p))", flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "Risikoposition", label = "Risikoposition", symbol = "Z", flags = OutcomeFlags.symbolformula });


            Add(new OutcomeCharacteristics() { id = "langfristigerUnternehmenssteuersatz", label = "langfristiger Unternehmenssteuersatz", symbol = "s", flags = OutcomeFlags.symbolformula, formatstring = "0.0%" });
            Add(new OutcomeCharacteristics() { id = "steuersatz0", label = "Gewichtung Unternehmenssteuersatz im Ergebnis", symbol = "s0", flags = OutcomeFlags.symbolformula, formatstring = "0.0%"  });
            Add(new OutcomeCharacteristics() { id = "steuersatz0b", label = "langfristiger Unternehmenssteuersatz im Tax-Shield", symbol = "s0b", flags = OutcomeFlags.symbolformula, formatstring = "0.0%"  });

            // Entries without a format string or style render their value with ToString, so the
            // text depends entirely on the value's own type.
            Add(new OutcomeCharacteristics() { id = "UsePslSteuer", label = "Persönliche Steuer berücksichtigen" });

            Add(new OutcomeCharacteristics() { id = "PslSteuersatz", label = "Persönlicher Steuersatz", symbol = "<offset><base>s</base><sub>P</sub></offset>", formatstring = "0.0%" , flags = OutcomeFlags.symbolformula});

            Add(new OutcomeCharacteristics() { id = "Eigenkapitalkosten", label = "Eigenkapitalkosten", symbol = "<offset><base>k</base><sub>EK</sub></offset>", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "Fremdkapitalkosten", label = "Fremdkapitalkosten", symbol = "<offset><base>k</base><sub>FK</sub></offset>", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });

            Add(new OutcomeCharacteristics() { id = "usepensionskosten", label = "Pensionskosten berücksichtigen" });
            

            Add(new OutcomeCharacteristics() { id = "WACCTyp", label = "WACC-Typ" });

            Add(new OutcomeCharacteristics() { id = "Dauer", label = "Planungsdauer für Risikomenge" });
            // The percent format string applies only when the value is IFormattable; any other
            // value falls back to ToString.
            Add(new OutcomeCharacteristics() { id = "ZinskorrekturWACC", label = "Zinskorrektur bei negativen Zahlungen" , formatstring = "0.0%" });
            
            
            // fvalue replaces the value column. It casts the outcome's value to RisikomassTyp,
            // looks up a position label for supportingvalues[0], and formats supportingvalues[1]
            // as a percentage. valueformula parses the resulting text as a formula. If a cast
            // fails, AddCell reports the error and leaves that cell empty.
            Add(new OutcomeCharacteristics() { id = "RisikomassBezugNiveau", label = "ausgewähltes Risikomass", symbol = "R", fvalue = doc => Risikomass.CreateRisikomass((RisikomassTyp)doc.value).Description(Investigator.DescriptionType.@short, CulturePositionLabel.GetLabel(doc.supportingvalues[0].ToString()), ((double)doc.supportingvalues[1]).ToString("0.#%")), flags = OutcomeFlags.valueformula });
            // Unlike RisikomassBezugNiveau, the callback here builds the label, so the indexes
            // move up by one: [0] is the measure type, [1] the position key and [2] the level. The
            // value itself is still formatted in the currency style.
            Add(new OutcomeCharacteristics() { id = "Risikomenge", label = "Risikomenge", flabel = doc => Risikomass.CreateRisikomass((RisikomassTyp)doc.supportingvalues[0]).Description(Investigator.DescriptionType.@short, CulturePositionLabel.GetLabel(doc.supportingvalues[1].ToString()), ((double)doc.supportingvalues[2]).ToString("0.#%")), flags = OutcomeFlags.labelformula, formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "Zielrating", label = "entspricht Zielrating von" });
            Add(new OutcomeCharacteristics() { id = "Diversifikationsfaktor", label = "Diversifikationsfaktor", symbol = "d", formatstring = "0.0" });
            
            Add(new OutcomeCharacteristics() { id = "Phase0", label = "Phase 0 (Detail-Planung)"});
            Add(new OutcomeCharacteristics() { id = "Phase1", label = "Phase 1" });
            Add(new OutcomeCharacteristics() { id = "Phase2", label = "Phase 2" });
            // The translated label is fetched once, when the registry is built, so the report
            // keeps the language that was active at that time.
            Add(new OutcomeCharacteristics() { id = "Growth1", label = _CentralServices.Translator(Central.Instance)["VC.Growth1"], symbol="<offset><base>w</base><sub>1</sub></offset>", flags = OutcomeFlags.symbolformula, formatstring = "0.0%" });
            Add(new OutcomeCharacteristics() { id = "Growth2", label = _CentralServices.Translator(Central.Instance)["VC.Growth2"], symbol = "<offset><base>w</base><sub>TV</sub></offset>", flags = OutcomeFlags.symbolformula, formatstring = "0.0%" });

            Add(new OutcomeCharacteristics() { id = "LaengePhase1", label = "Dauer in Jahren"});
            Add(new OutcomeCharacteristics() { id = "RepraesentativePeriode", label = "Repräsentative Periode", symbol="i"});
            Add(new OutcomeCharacteristics() { id = "Macauly", label = "Macauly Duration", formatstring = "0.0" });
            
            Add(new OutcomeCharacteristics() { id = "Variationskoeffizient", label = "Variationskoeffizient", symbol = "<offset><base>V</base><sub>i</sub></offset>", formatstring = "0.00", flags = OutcomeFlags.symbolformula });
            // The callback casts supportingvalues[1] to double whether or not the suffix is used,
            // so both supporting values must be present. For example, (true, 0.95) gives
            // "Risikopreis zum Niveau 95%" and (false, 0.95) gives "Risikopreis". labelformula is
            // not set, so the result goes into a plain text cell.
            Add(new OutcomeCharacteristics() { id = "Risikopreis", label = "Risikopreis", symbol = "<offset><base><symbol>lambda</symbol></base><sub>p</sub></offset>", formatstring = "0.00", flabel = x => string.Format("Risikopreis" + ((bool)x.supportingvalues[0] ? " zum Niveau {0:0.#%}" : string.Empty), (double)x.supportingvalues[1]), flags = OutcomeFlags.symbolformula });
            // The label logic is the same as for Risikopreis; only the symbol subscript differs.
            Add(new OutcomeCharacteristics() { id = "RisikopreisSAQ", label = "Risikopreis", symbol = "<offset><base><symbol>lambda</symbol></base><sub>TV</sub></offset>", formatstring = "0.00", flabel = x => string.Format("Risikopreis" + ((bool)x.supportingvalues[0] ? " zum Niveau {0:0.#%}" : string.Empty), (double)x.supportingvalues[1]), flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "RisikodjustierterDiskontierungszinssatz", label = "Risikodjustierter Diskontierungszinssatz" , symbol = "<offset><base>k</base><super>rA</super></offset>", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });
            
            // This entry combines both mechanisms: the label gets {0} filled from supporting
            // values, and the symbol is parsed as a formula.
            Add(new OutcomeCharacteristics() { id = "PDTV", label = "Ausfallwahrscheinlichkeit {0} in Terminal Value", symbol = "<offset><base>p</base><sub>TV</sub></offset>", formatstring = "0.0%", flags = OutcomeFlags.symbolformula | OutcomeFlags.labelformat});
            Add(new OutcomeCharacteristics() { id = "DiskontierungszinsTV", label = "Diskontierungszins in Terminal Value", symbol = "<offset><base>i</base><sub>TV</sub></offset>", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "DiskontierungszinsTVTaxShield", label = "Diskontierungszins Tax-Shield in Terminal Value", symbol = "<offset><base>i</base><sub>Tax</sub></offset>", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "TerminalValueMultiple", label = "Terminal Value Multiple", symbol = "<offset><base>m</base><sub>TV</sub></offset>", formatstring = "0.0", flags = OutcomeFlags.symbolformula });
            // The position label is resolved when the registry is built, so this entry and
            // NettobankverbindlichkeitenZumStichtag share the same label and differ only in their
            // symbol.
            Add(new OutcomeCharacteristics() { id = "Nettobankverbindlichkeiten", label = CulturePositionLabel.GetLabel("Nettobankverbindlichkeiten"), symbol = "<offset><base>NBV</base><sub>Ist</sub></offset>", formatname = numberstyle.currency, flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "Pensionsrueckstellungen", label = CulturePositionLabel.GetLabel("Pensionsrueckstellungen"), symbol = "<offset><base>PensRstl</base><sub>Ist</sub></offset>", formatname = numberstyle.currency, flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "NettobankverbindlichkeitenZumStichtag", label = CulturePositionLabel.GetLabel("Nettobankverbindlichkeiten"), symbol = "<offset><base>NBV</base><sub>Stichtag</sub></offset>", formatname = numberstyle.currency, flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "PensionsrueckstellungenZumStichtag", label = CulturePositionLabel.GetLabel("Pensionsrueckstellungen"), symbol = "<offset><base>PensRstl</base><sub>Stichtag</sub></offset>", formatname = numberstyle.currency, flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "TaxShield", label = CulturePositionLabel.GetLabel("TaxShield"), symbol = "TS", formatname = numberstyle.currency, flags = OutcomeFlags.symbolformula });
            // No symbolformula flag is set, so "EK" goes into a plain text cell and is not parsed.
            Add(new OutcomeCharacteristics() { id = "eigenkapital", symbol = "EK", label = CulturePositionLabel.GetLabel("eigenkapital"), formatname = numberstyle.currency });
            
            // The symbol has no flag, so it is shown as plain text.
            Add(new OutcomeCharacteristics() { id = "Sicherheitsabschlag", label = "Sicherheitsabschlag", symbol = "SA", formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "Sicherheitsäquivalent", label = "Sicherheitsäquivalent", symbol = "SÄQ", formatname = numberstyle.currency });

            Add(new OutcomeCharacteristics() { id = "FundamentalerWertderZahlungohneSteuer", label = "Fundamentaler Wert der Zahlung nach Steuer ohne Tax-Shield", formatname = numberstyle.currency, symbol = "W(<tilde>Z</tilde>)", flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "TaxShieldBase", label = "Tax-Shield-Basis", formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "FundamentalerWertderZahlungmitSteuer", label = "Fundamentaler Wert der Zahlung nach Steuer", symbol = "<offset><base>W(<tilde>Z</tilde>)</base><sub>Stichtag</sub></offset>", flags = OutcomeFlags.symbolformula, formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "FundamentalerWertderZahlung", label = "Fundamentaler Wert der Zahlung", symbol = "<offset><base>W(<tilde>Z</tilde>)</base><sub>0</sub></offset>", flags = OutcomeFlags.symbolformula, formatname = numberstyle.currency });
            // The Max(...) symbol is a display formula only; this entry does not compute the
            // maximum.
            Add(new OutcomeCharacteristics() { id = "FundamentalerWertmitSteuer", label = "Fundamentaler Wert mit Steuer", symbol = "Max(<offset><base>EK</base><sub>0</sub></offset>, <offset><base>W(<tilde>Z</tilde>)</base><sub>0</sub></offset>)", flags = OutcomeFlags.symbolformula, formatname = numberstyle.currency });

            Add(new OutcomeCharacteristics() { id = "zahlungswertzumstichtag", label = "Fundamentaler Wert der Zahlung zum Bewertungsstichtag", symbol = "<offset><base>W(<tilde>Z</tilde>)</base><sub>Stichtag</sub></offset>", flags = OutcomeFlags.symbolformula, formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "eigenkapitalzumstichtag", label = "Substanzwert zum Bewertungsstichtag", symbol = "<offset><base>EK</base><sub>Stichtag</sub></offset>", flags = OutcomeFlags.symbolformula, formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "FundamentalerUnternehmenswertBewertungsstichtag", label = "Fundamentaler Unternehmenswert mit Steuereffekten zum Bewertungsstichtag", symbol = "Max(<offset><base>EK</base><sub>Stichtag</sub></offset>,  <offset><base>W(<tilde>Z</tilde>)</base><sub>Stichtag</sub></offset>)", flags = OutcomeFlags.symbolformula, formatname = numberstyle.currency });

            // The label is assembled at construction from a fixed prefix, a looked-up position
            // label and a suffix.
            Add(new OutcomeCharacteristics() { id = "bedingteROCETV", label = "bedingte " +  CulturePositionLabel.GetLabel("GKR_ROCE") + " in TV", formatstring = "0.0%" });
            Add(new OutcomeCharacteristics() { id = "EigenkapitalrenditeNachSteuernTV", label = CulturePositionLabel.GetLabel("EigenkapitalrenditeNachSteuern") + " in TV", formatstring = "0.0%" });
            Add(new OutcomeCharacteristics() { id = "GewinnvortragTV", label = CulturePositionLabel.GetLabel("Gewinnvortrag") + " in TV", formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "ImpliziteAusschüttungsquoteTV", label = "Implizite Ausschüttungsquote in TV", formatstring = "0.0%" });

            Add(new OutcomeCharacteristics() { id = "Inflation", label = "Inflation", formatstring = "0.0%"});
            Add(new OutcomeCharacteristics() { id = "FKZinssatz", label = "FK Zinssatz", formatstring = "0.0%", symbol = "<offset><base>k</base><super>0</super><sub>FK</sub></offset>", flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "RR", label = "Implizite Recovery Rate", formatstring = "0.0%", flags = OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "FKKostensatz", label = "FK Kostensatz", formatstring = "0.0%" , symbol = "<offset><base>k</base><sub>FK</sub></offset>", flags = OutcomeFlags.symbolformula});
            Add(new OutcomeCharacteristics() { id = "VerschuldungsgradzuMarktwerten", label = "Verschuldungsgrad zu Marktwerten", formatstring = "0.0%" });
            Add(new OutcomeCharacteristics() { id = "Betalevered", label = "Beta (implizit, levered)" , formatstring = "0.00", symbol = "<symbol>beta</symbol>", flags = OutcomeFlags.symbolformula});
            Add(new OutcomeCharacteristics() { id = "Betaunlevered", label = "Beta (implizit, unlevered)" , formatstring = "0.00", symbol = "<symbol>beta</symbol>", flags = OutcomeFlags.symbolformula});

            Add(new OutcomeCharacteristics() { id = "KGV", label = "KGV", formatstring = "0.00"});
            Add(new OutcomeCharacteristics() { id = "KCV", label = "KCV", formatstring = "0.00"});
            Add(new OutcomeCharacteristics() { id = "KBV", label = "KBV", formatstring = "0.00"});
            Add(new OutcomeCharacteristics() { id = "KUV", label = "KUV", formatstring = "0.00"});

            Add(new OutcomeCharacteristics() { id = "EBITMultiple", label = "EBIT-Multiple", formatstring = "0.00" });
            Add(new OutcomeCharacteristics() { id = "EBITDAMultiple", label = "EBITDA-Multiple", formatstring = "0.00" });



            // Registering the empty key lets a line created with an empty id resolve instead of
            // throwing. Its label and symbol cells come out empty, because AddCell writes an empty
            // cell for empty text.
            Add(new OutcomeCharacteristics() { id = string.Empty,   label = string.Empty });
            Add(new OutcomeCharacteristics() { id = "BedingteIlliquiditaet", label = "Bedingte Illiquidität" , formatstring = "0.0%" });
            Add(new OutcomeCharacteristics() { id = "BedingteÜberschuldung", label = "Bedingte Überschuldung", formatstring = "0.0%" });
            Add(new OutcomeCharacteristics() { id = "BedingteInsolvenz", label = "Bedingte Insolvenz" , formatstring = "0.0%" });

            // flabel builds the label from the position key in supportingvalues[0], which must be
            // a string because of the cast. Neither label nor symbol is flagged as a formula, so
            // both appear as plain text.
            Add(new OutcomeCharacteristics() { id = "MittelwertErgebnisbezug", formatname = numberstyle.currency, flabel = x=> "Mittelwert " + CulturePositionLabel.GetLabel((string)x.supportingvalues[0]), symbol = "E"});
            Add(new OutcomeCharacteristics() { id = "MittelwertZahlung", formatname = numberstyle.currency, flabel = x => CulturePositionLabel.GetLabel((string)x.supportingvalues[0]) + " nach Steuer", symbol="Z"});

            Add(new OutcomeCharacteristics() { id = "Diskontierungsfaktor", label = "Diskontierungsfaktor" , formatstring = "0.0%" });
            Add(new OutcomeCharacteristics() { id = "DiskontierterPeriodenwert", label = "diskontierter Periodenwert", symbol = "<offset><base>W(<offset><base><tilde>Z</tilde></base><sub>i</sub></offset>)</base><sub>0</sub></offset>", flags = OutcomeFlags.symbolformula, formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "DiskontierterPeriodenwertStichtag", label = "diskontierter Periodenwert zum Stichtag", symbol = "<offset><base>W(<offset><base><tilde>Z</tilde></base><sub>i</sub></offset>)</base><sub>Stichtag</sub></offset>", flags = OutcomeFlags.symbolformula, formatname = numberstyle.currency });

            Add(new OutcomeCharacteristics() { id = "UnternehmenswertTaxShield", label = "Unternehmenswert inkl. Tax-Shield", symbol = "<offset><base>U</base><sub>0,TS</sub></offset>", flags = OutcomeFlags.symbolformula, formatname=numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "UnternehmenswertZumStichtag", label = "Unternehmenswert zum Stichtag", symbol = "<offset><base>U</base><sub>Stichtag</sub></offset>", flags = OutcomeFlags.symbolformula, formatname=numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "Unternehmenswert", label = "Unternehmenswert", symbol = "<offset><base>U</base><sub>0</sub></offset>", flags = OutcomeFlags.symbolformula, formatname=numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "UnternehmenswertStichtag", label = "Unternehmenswert zum Stichtag", symbol = "<offset><base>U</base><sub>Stichtag</sub></offset>", flags = OutcomeFlags.symbolformula, formatname=numberstyle.currency });

            // The symbol text comes from Sequences.Index when the registry is built and is then
            // parsed as a formula because of symbolformula.
            Add(new OutcomeCharacteristics() { id = "ESicherheitsabschlag", label = "ergebnisunabhängiger Sicherheitsabschlag", formatname = numberstyle.currency, symbol = Evdavik.TimeSeries.Sequences.Index("SA", "Un"), flags=OutcomeFlags.symbolformula });
            // The percent style maps to the one-optional-digit percent format in FillRow.
            Add(new OutcomeCharacteristics() { id = "SAF1", label = "Sicherheitsabschlag auf Ergebnis", formatname = numberstyle.percent, symbol = Evdavik.TimeSeries.Sequences.Index("SA", "E"), flags=OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "SAF2", label = "Sicherheitsabschlag auf Umsatz", formatname = numberstyle.percent, symbol = Evdavik.TimeSeries.Sequences.Index("SA", "U"), flags=OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "SAF3", label = "Sicherheitsabschlag auf Risikomenge", formatname = numberstyle.percent, symbol = Evdavik.TimeSeries.Sequences.Index("SA", "R(E)"), flags=OutcomeFlags.symbolformula });
            Add(new OutcomeCharacteristics() { id = "Einjahresrisikomenge", label = "Einjahresrisikomenge", formatname = numberstyle.currency });
            Add(new OutcomeCharacteristics() { id = "Mehrjahresrisikomenge", label = "Mehrjahresrisikomenge", formatname = numberstyle.currency });
            
        }

        /// <summary>
        /// Dictionary.Add throws an ArgumentException on an id that is already present, ignoring
        /// case, and an ArgumentNullException on a null id. Because the constructor uses this
        /// method, a duplicate entry there would make the registry fail to build.
        /// </summary>
        public void Add(OutcomeCharacteristics ch)
        {
            outcome.Add(ch.id, ch);
        }
    }
}
