/*
 * Checks credit schedules built from ordered phases (annuity, bond, balloon annuity, final
 * repayment) and instruments that return modified schedules (repayment suspension, rate change).
 * It also checks overdraft splitting, the Basel equity requirement, currency hedges, a percent
 * key-figure control and the Excel credit import. Kredit and Jahr build every credit from Start
 * with the "30/360" calendar and compare amounts per calendar year. Several tests replace services
 * on the shared Central instance, such as the current document, console, error handler, translator
 * and catalog. Only the key-figure test restores what it changed, so later tests see the rest.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using ClosedXML.Excel;
using Evdavik;
using Evdavik.Documents;
using Evdavik.ExcImport;
using norlebex.Divers;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>052 norlebex.KreditSpiegel: credits computed over their phases, overdraft lines, instruments, hedges.</summary>
    public class KreditSpiegelTests
    {
        /// <summary>
        /// Every credit begins here, so a five-year phase ends on 31 Dec 2024 and a three-year
        /// phase on 31 Dec 2022, as the tests assert.
        /// </summary>
        static readonly DateTime Start = new DateTime(2020, 1, 1);

        /// <summary>
        /// One calendar year from 1 Jan to 31 Dec, used to sum interest, instalments and repayments
        /// per year.
        /// </summary>
        static Interval Jahr(int year) => new Interval(new DateTime(year, 1, 1), new DateTime(year, 12, 31), true);

        /// <summary>
        /// The phases are passed on in the given order. Later phases such as PhaseSchluss follow
        /// the earlier ones.
        /// </summary>
        static BaseKredit Kredit(double nominal, params KreditPhase[] phasen) =>
            new BaseKredit { nominal = nominal, anfang = Start, kalender = "30/360", Phasen = phasen };

        [Fact]
        public void AnnuityCreditIsRepaidWithConstantInstalments()
        {
            // 100,000 at 5 % over five years: year one's interest is 5 % of the full nominal,
            // 5,000, because nothing has been repaid before it.
            var k = Kredit(100000, new PhaseAnnuitaet { TotalLength = new DaySpan(5, 0, 0), Zinssatz = new ZinsDefinition(0.05) });
            var ph = k.Kreditphasen;

            Assert.Equal(new DateTime(2024, 12, 31), ph.ende);
            // The day before Start still shows the full nominal as the remaining debt.
            Assert.Equal(100000, ph.Restschuld(Start.AddDays(-1), null), 6);
            Assert.Equal(0, ph.Restschuld(ph.ende, null), 4);
            Assert.Equal(5000, ph.Zinsaufwand(Jahr(2020), null), 4);          // 5% on the full nominal in year 1
            Assert.Equal(ph.Rate(Jahr(2020), null), ph.Rate(Jahr(2024), null), 4); // annuity: same instalment every year
            // The five yearly repayments together must equal the nominal, 100,000.
            Assert.Equal(100000, Enumerable.Range(2020, 5).Sum(y => ph.Tilgung(Jahr(y), null)), 4);
        }

        [Fact]
        public void BondKeepsItsDebtUntilTheFinalRepayment()
        {
            // Interest-only bond over three years, followed by a final phase that repays all
            // 250,000 at once.
            var k = Kredit(250000, new PhaseAnleihe { TotalLength = new DaySpan(3, 0, 0), Zinssatz = new ZinsDefinition(0.06) },
                                   new PhaseSchluss { Schlusstilgung = 250000, Final = true });
            var ph = k.Kreditphasen;

            Assert.Equal(new DateTime(2022, 12, 31), ph.ende);
            Assert.Equal(250000, ph.Restschuld(new DateTime(2022, 6, 30), null), 6);
            Assert.Equal(0, ph.Tilgung(Jahr(2021), null), 6);                  // interest only until the end
            Assert.Equal(250000, ph.Tilgung(Jahr(2022), null), 6);             // repaid in full on the last day
            // Two days after the end, the debt is gone.
            Assert.Equal(0, ph.Restschuld(new DateTime(2023, 1, 2), null), 6);
        }

        [Fact]
        public void RepaymentSuspensionMovesTheEndOfTheCredit()
        {
            var k = Kredit(60000, new PhaseAnnuitaet { TotalLength = new DaySpan(3, 0, 0), Zinssatz = new ZinsDefinition(0.04) });
            // Suspends repayment for 2021. The three-year credit then ends one year later, on 31
            // Dec 2023 instead of 31 Dec 2022.
            var aussetzung = new Tilgungsaussetzung { AnfangWirkung = new DateTime(2021, 1, 1), Span = new DaySpan(1, 0, 0) };

            // ModifyKredit returns a new schedule, and the assertions check only that result.
            var neu = aussetzung.ModifyKredit(k.Kreditphasen, null);

            Assert.Equal(new DateTime(2023, 12, 31), neu.ende);
            Assert.Equal(0, neu.Tilgung(Jahr(2021), null), 6);                  // no repayment in the suspended year
            // With no repayment in 2021, the debt at the end of 2021 equals the debt at the end of
            // 2020.
            Assert.Equal(neu.Restschuld(new DateTime(2020, 12, 31), null), neu.Restschuld(new DateTime(2021, 12, 31), null), 6);
            Assert.Equal(0, neu.Restschuld(neu.ende, null), 4);
        }

        [Fact]
        public void EditedPhasesAreComputedAfterAFirstRead()
        {
            var k = Kredit(100000, new PhaseAnnuitaet { TotalLength = new DaySpan(5, 0, 0), Zinssatz = new ZinsDefinition(0.05) });
            Assert.Equal(new DateTime(2024, 12, 31), k.Kreditphasen.ende);

            // Replaces the phases after Kreditphasen was already read once. The end must follow
            // the new three-year phase, so an earlier read must not leave the old schedule in
            // place.
            k.Phasen = new KreditPhase[] { new PhaseAnnuitaet { TotalLength = new DaySpan(3, 0, 0), Zinssatz = new ZinsDefinition(0.05) } };

            Assert.Equal(new DateTime(2022, 12, 31), k.Kreditphasen.ende);
        }

        [Fact]
        public void RateChangeOnAPhaseBoundaryKeepsTheOtherPhases()
        {
            // Two annuity phases of two and three years. The second begins on 1 Jan 2022, the
            // start of the rate change below.
            var k = Kredit(100000, new PhaseAnnuitaet { TotalLength = new DaySpan(2, 0, 0), Zinssatz = new ZinsDefinition(0.05) },
                                   new PhaseAnnuitaet { TotalLength = new DaySpan(3, 0, 0), Zinssatz = new ZinsDefinition(0.05) });
            var aenderung = new InstrumentKreditzins { AnfangWirkung = new DateTime(2022, 1, 1), Span = new DaySpan(1, 0, 0), Zins = new ZinsDefinition(0.03) };

            var neu = aenderung.ModifyKredit(k.Kreditphasen, null);

            // A change that starts exactly on a phase boundary must leave the end, the first
            // year's instalment and the debt at the end of 2021 unchanged.
            Assert.Equal(k.Kreditphasen.ende, neu.ende);
            Assert.Equal(k.Kreditphasen.Rate(Jahr(2020), null), neu.Rate(Jahr(2020), null), 4);
            Assert.Equal(k.Kreditphasen.Restschuld(new DateTime(2021, 12, 31), null), neu.Restschuld(new DateTime(2021, 12, 31), null), 4);
        }

        [Fact]
        public void RateChangeKeepsTheProjectedPeriodsOfAnAnnuity()
        {
            // paid as if over 10 years, ending after 5
            var k = Kredit(100000, new PhaseAnnuitaet { TotalLength = new DaySpan(5, 0, 0), ProjectionPeriods = 10, Zinssatz = new ZinsDefinition(0.05) });
            // The instalment of an annuity projected over ten years but ending after five, taken
            // before any change.
            double rate = k.Kreditphasen.Rate(Jahr(2020), null);

            foreach (int jahr in new[] { 2020, 2022 }) // on the phase's begin (clone) and within it (split)
            {
                // The change keeps the same 5 %, so the 2020 instalment may not move. This is
                // checked both at the phase's start and in its middle.
                var aenderung = new InstrumentKreditzins { AnfangWirkung = new DateTime(jahr, 1, 1), Span = new DaySpan(1, 0, 0), Zins = new ZinsDefinition(0.05) };
                Assert.Equal(rate, aenderung.ModifyKredit(k.Kreditphasen, null).Rate(Jahr(2020), null), 4);
            }
        }

        [Fact]
        public void ChangedBalloonAnnuityKeepsItsBalloon()
        {
            // 100,000 over 5 years, 40,000 of it left to the final repayment
            var k = Kredit(100000, new PhaseAnnuitaetEnde { TotalLength = new DaySpan(5, 0, 0), Zinssatz = new ZinsDefinition(0.05) },
                                   new PhaseSchluss { Schlusstilgung = 40000, Final = true });
            // 100,000 over five years with 40,000 left for the final phase, so the annuity repays
            // 60,000 over the five years.
            var ph = k.Kreditphasen;

            // the same rate over the whole phase (clone): nothing changes
            var zins = new InstrumentKreditzins { AnfangWirkung = Start, Span = new DaySpan(5, 0, 0), Zins = new ZinsDefinition(0.05) }.ModifyKredit(ph, null);
            // A change over the whole phase at an unchanged rate must reproduce every yearly
            // repayment from 2020 to 2024.
            foreach (int y in Enumerable.Range(2020, 5))
                Assert.Equal(ph.Tilgung(Jahr(y), null), zins.Tilgung(Jahr(y), null), 4);
            // no repayment in 2021 (split): the later repayments move on by a year
            var aussetzung = new Tilgungsaussetzung { AnfangWirkung = new DateTime(2021, 1, 1), Span = new DaySpan(1, 0, 0) }.ModifyKredit(ph, null);
            Assert.Equal(ph.Tilgung(Jahr(2020), null), aussetzung.Tilgung(Jahr(2020), null), 4);
            // The repayments of 2021 to 2024 must reappear one year later, in 2022 to 2025.
            foreach (int y in Enumerable.Range(2021, 4))
                Assert.Equal(ph.Tilgung(Jahr(y), null), aussetzung.Tilgung(Jahr(y + 1), null), 4);
        }

        /// <summary>The catalogue "NORLEBEX.Dispo" with one key figure.</summary>
        class DispoKatalog : Evdavik.Framework.Katalog.IKatalog
        {
            /// <summary>
            /// The one key-figure set that this catalogue returns. Any other name or key yields
            /// null, adding is ignored, and the element list is empty.
            /// </summary>
            public DispoKennzahlen Dispo;
            public T Get<T>(string name) where T : class => name == "NORLEBEX.Dispo" ? Dispo as T : null;
            public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
            public bool ContainsElement(string key) => key == "NORLEBEX.Dispo";
            public void AddRange(IEnumerable<Evdavik.Framework.Katalog.IKatalogElement> elements) { }
            public void Add(Evdavik.Framework.Katalog.IKatalogElement element) { }
            public void Clear() { }
            public Evdavik.Framework.Katalog.IKatalogElement this[IDType<Cat> key] => null;
            public IEnumerable<Evdavik.Framework.Katalog.IKatalogElement> Elements => new Evdavik.Framework.Katalog.IKatalogElement[0];
        }

        [Fact]
        public void PercentKeyFigureTakesItsLimitsAsEntered()
        {
            // Runs NavBase.Program's static constructor, so the services it puts into Central
            // exist before the control is built.
            RuntimeHelpersRun();
            // Keeps a translator that is already set, and only otherwise installs Texts, which
            // returns the keys themselves.
            if (Central.Instance.Get(Sole.Translator) == null) Central.Instance.Set(Sole.Translator, (ILocalizeString)new Texts());
            // Marks "eigenkapitalquote" with the "percent" format, which the control uses to show
            // and parse the limits.
            var format = new System.Xml.XmlDocument().CreateAttribute("format");
            format.Value = "percent";
            var cfg = new teldarel.MJPlanung.JAConfigN
            {
                DatenList = new[] { new teldarel.data.JAConfig.DataSection { name = "Ist", data = new[] { new teldarel.data.JAConfig.JAData { name = "eigenkapitalquote", attributes = new[] { format } } } } },
            };
            // Replaces the global templates and leaves them set after the test.
            teldarel.data.GlobalTemplates.Templates = Evdavik.Aggr.TemplateLoader.Build(cfg);
            var ja = new teldarel.data.Jahresabschluesse(teldarel.data.GlobalTemplates.Templates.isttemplate).CreateJahresabschluss();
            // An equity ratio of 10 %, inside the key figure's range from 5 % to 20 %.
            ja["eigenkapitalquote"] = 0.1;
            // an equity ratio from 5 % to 20 %, limits 15 % and 8 %
            var kz = new DispoKennzahl { member = "eigenkapitalquote", BestCase = 0.2, WorstCase = 0.05, ObergrenzeDefault = 0.15, UntergrenzeDefault = 0.08 };
            // The previous catalogue is saved, and it is put back in the finally block.
            var katalog = Central.Instance.Get(Sole.Catalog);
            Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)new DispoKatalog { Dispo = new DispoKennzahlen { Kennzahlen = new[] { kz } } });
            var culture = Thread.CurrentThread.CurrentCulture;
            var uiculture = Thread.CurrentThread.CurrentUICulture;
            // Both cultures are saved above and restored in the finally block, so other tests keep
            // their own number format.
            Thread.CurrentThread.CurrentCulture = Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo("de-DE"); // "15,0 %"
            try
            {
                using (var c = new norlebex.KreditSpiegel.Forms.LiquiditätsunterscheidungskennzahlControl())
                {
                    // Fills the control from the catalogue's key figure and the statement. The
                    // limit boxes are read back after this.
                    c.SetDP(new DispoParameter(), ja);
                    // Finds the box by name, searching nested controls. Indexing [0] throws if no
                    // such box exists.
                    var oben = (Evdavik.BaseCtrl.DoubleBox)c.Controls.Find("RatingObergrenze", true)[0];
                    var unten = (Evdavik.BaseCtrl.DoubleBox)c.Controls.Find("RatingUntergrenze", true)[0];
                    Assert.True(oben.TryParseValue(oben.Text, out double o));
                    Assert.True(unten.TryParseValue(unten.Text, out double u));
                    // The parsed text gives back exactly 0.15 and 0.08, the limits as they were
                    // entered.
                    Assert.Equal(0.15, o, 6);
                    Assert.Equal(0.08, u, 6);
                    // 0.25 lies above the best case of 0.2, so the box rejects it even though it
                    // is formatted correctly.
                    Assert.False(oben.TryParseValue(oben.NumberFormat.Format(0.25), out _)); // 25 % lies outside the range
                }
            }
            finally
            {
                Central.Instance.Set(Sole.Catalog, katalog);
                Thread.CurrentThread.CurrentCulture = culture;
                Thread.CurrentThread.CurrentUICulture = uiculture;
            }
        }

        /// <summary>
        /// Builds an EUR overdraft line with its limit, its rate and its rate for overdrawing. It
        /// is converted to the form the splitter works on, and UpdateLimitEUR is called before the
        /// line is used.
        /// </summary>
        static TDispo Linie(string name, double limit, double zins, double uezins)
        {
            var d = new Dispo(name, new ZinsDefinition(zins), limit, new ZinsDefinition(uezins), "EUR", name, false, 0, new Recovery()).ToTDispo(0, null);
            d.UpdateLimitEUR(0);
            return d;
        }

        [Fact]
        public void OverdraftUseFillsTheCheapestLineFirst()
        {
            var billig = Linie("A", 100000, 0.04, 0.10);
            var teuer = Linie("B", 50000, 0.06, 0.12);

            // 120,000 of demand: the 4 % line is filled to its 100,000 limit, and the remaining
            // 20,000 go to the 6 % line. The interest is 4,000 + 1,200 = 5,200.
            double zins = new DispoSplitterZins(150000).SplitDispos(new[] { billig, teuer }, 120000, 0);

            Assert.Equal(100000, billig.LastInanspruchnahmeEUR, 6);
            Assert.Equal(20000, teuer.LastInanspruchnahmeEUR, 6);
            Assert.Equal(100000 * 0.04 + 20000 * 0.06, zins, 6);
        }

        [Fact]
        public void OverdraftAboveAllLimitsIsSpreadEvenlyAtTheOverdraftRate()
        {
            var a = Linie("A", 100000, 0.04, 0.10);
            var b = Linie("B", 50000, 0.06, 0.12);

            // 20,000 above the combined 150,000 limit is split evenly, 10,000 per line, at each
            // line's overdraft rate. The interest is 4,000 + 1,000 + 3,000 + 1,200 = 9,200.
            double zins = new DispoSplitterZins(150000).SplitUeberziehung(new[] { a, b }, 20000, 0);

            Assert.Equal(110000, a.LastInanspruchnahmeEUR, 6);
            Assert.Equal(60000, b.LastInanspruchnahmeEUR, 6);
            Assert.Equal(100000 * 0.04 + 10000 * 0.10 + 50000 * 0.06 + 10000 * 0.12, zins, 6);
        }

        [Fact]
        public void EquityRequirementFollowsTheBaselCurve()
        {
            // a bond of 100,000 with 45 % loss given default, 2.5 years (913 days) left, default probability 1 %
            var k = Kredit(100000, new PhaseAnleihe { TotalLength = new DaySpan(5, 0, 0), Zinssatz = new ZinsDefinition(0.05) },
                                   new PhaseSchluss { Schlusstilgung = 100000, Final = true });
            // A recovery rate of 0.55 leaves a loss given default of 45 %.
            k.RecoveryRate.Rate = 0.55;
            // Evaluated on 3 Jan 2022 with a default probability of 0.01, varying only the
            // turnover.
            Func<double, double> eka = umsatz => Bewertung.EKAnforderung(k.Kreditphasen, new DateTime(2022, 7, 3), 0.01, null, false, umsatz, false);

            Assert.Equal(0.07385, eka(60000000), 5);   // risk weight 92.32 %
            // up to 5 million turnover the correlation is 0.04 lower, at 27.5 million 0.02
            Assert.Equal(0.05791, eka(5000000), 5);
            // The expected values are checked to five decimals.
            Assert.Equal(0.06576, eka(27500000), 5);
        }

        [Fact]
        public void ImportReadsACreditRowOfTheExcelTable()
        {
            // One sheet row: the name, the credit type, an "x" flag, the amount, the start as an
            // OLE date number, and the payment interval text.
            var data = new object[,]
            {
                { "Darlehen A", "Annuität", "x", 250000.0, new DateTime(2021, 3, 31).ToOADate(), "quartalsweise" },
            };
            // The data is placed as if it began at cell A3. NextLine must be called before the
            // first row can be read.
            var row = new ImportKredite.ObjectImport(data, ImportKredite.ObjectImport.FromCellName("A3"));

            Assert.True(row.NextLine());
            Assert.Equal("Darlehen A", row.String(0));
            Assert.True(row.Bool(2, "x"));
            Assert.Equal(250000, row.Double(3));
            Assert.Equal(new DateTime(2021, 3, 31), row.Date(4));
            // "quartalsweise" maps to 3, and any unknown text falls back to 1.
            Assert.Equal(3, ImportKredite.CreateZahlungsweise(row.String(5)));
            Assert.Equal(1, ImportKredite.CreateZahlungsweise("unbekannt"));     // unknown text: monthly
            // Only one row was given, so a second NextLine reports the end.
            Assert.False(row.NextLine());
        }

        [Fact]
        public void DeleteButtonImageIsInTheResources()
        {
            // The delete button's bitmap is read from the embedded resources and must be 16 by 16
            // pixels.
            var bmp = norlebex.KreditSpiegel.Properties.Resources.ButtonDelete;
            Assert.Equal(16, bmp.Width);
            Assert.Equal(16, bmp.Height);
        }

        [Fact]
        public void CurrencyHedgeResults()
        {
            // A long put and a long future, both at 1.10 between EUR and USD, with amount and
            // price set only for period 1.
            var put = new norlebex.Risikofaktor.Waehrungsabsicherung("Put", WAType.PutLong, 2, 1.10, "EUR", "USD");
            put.SetBetrag(1, 1000);
            put.SetPreis(1, 20);
            var future = new norlebex.Risikofaktor.Waehrungsabsicherung("Future", WAType.FutureLong, 2, 1.10, "EUR", "USD");
            future.SetBetrag(1, 1000);

            // At a rate of 1.00, the put's inner value is 1000 × (1.10 − 1.00) = 100, less the
            // price of 20, giving 80. The long future gains 100 when the rate rises to 1.20.
            Assert.Equal(1000 * 0.10 - 20, put.Ergebnis(1, 1.00), 6);   // in the money: inner value less price
            Assert.Equal(-20, put.Ergebnis(1, 1.20), 6);                // out of the money: only the price
            Assert.Equal(1000 * 0.10, future.Ergebnis(1, 1.20), 6);
            // Period 0 has no amount, so the result there is 0.
            Assert.Equal(0, put.Ergebnis(0, 1.00), 6);                  // nothing hedged in period 0
        }

        /// <summary>
        /// Collects prompts and reported errors in one list, drops log and status messages, and
        /// answers every question with Cancel.
        /// </summary>
        class Lines : IConsole, IErrorHandler
        {
            public void ReportError(Exception ex) => Prompts.Add(ex.ToString());
            public readonly List<string> Prompts = new List<string>();
            public void Log(string message, ConsoleCategory category) { }
            public void Prompt(string message, ConsoleCategory category) => Prompts.Add(message);
            public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category) => ConsoleResult.Cancel;
            public void Status(StatusMessage message) { }
        }

        /// <summary>No texts are shipped: the keys, and a valid file filter for the file dialog of SelectExcelTable.</summary>
        class Texts : ILocalizeString
        {
            /// <summary>
            /// Returns each key unchanged, except "FileFilter", which must be a valid filter for
            /// the file dialog.
            /// </summary>
            public string this[string key] => key == "FileFilter" ? "Excel|*.xlsx" : key;
        }

        /// <summary>A credit row of the import sheet (columns A..AM) with a fixed rate.</summary>
        static object[] Zeile(string name, string art, string waehrung)
        {
            // Thirty-nine cells for columns A to AM, all preset to 0.0 before the used ones are
            // filled. Index 6 is column G, the currency.
            var z = new object[39];
            for (int i = 0; i < z.Length; i++) z[i] = 0.0;
            z[0] = name; z[1] = art; z[2] = true; z[3] = false; z[4] = "Firma"; z[5] = 100000.0; z[6] = waehrung;
            z[7] = new DateTime(2020, 1, 1); z[8] = "30/360"; z[10] = "%"; z[12] = "%";
            z[14] = new DateTime(2020, 1, 1); z[15] = new DateTime(2024, 12, 31); z[17] = ""; z[18] = "jährlich";
            // A fixed rate of 5 % from 2020 to 2024, so the imported credit gives 5,000 interest
            // in 2020.
            z[22] = z[25] = z[28] = z[31] = "Festzins"; z[29] = 0.05; z[30] = 1.0;
            z[34] = z[35] = z[36] = false; z[37] = "jährlich"; z[38] = "Hausbank";
            return z;
        }

        [Fact]
        public void CreditsAreImportedFromAnExcelSheetIntoTheDocument()
        {
            RuntimeHelpersRun();
            // Only EUR is defined as a currency, so a row in "XYZ" cannot be read.
            Evdavik.TimeSeries.TSSetup.SysDefinitions = new Evdavik.TimeSeries.Data.RFSysDefinitions(new Evdavik.TimeSeries.ITSDef[] {
                new Evdavik.TimeSeries.RFDef { ID = "EUR", label = "EUR", group = "currency" } });
            var t = new DocTemplate();
            t.RegisterExtension(new KreditspiegelExtension());
            var doc = new XMLBasedDocument(t);
            // The imported credits are written into the current document, so this document is the
            // one that is read afterwards.
            Central.Instance.Set(Only.CurrentDocumentInformation, (IDocumentInformation)new Evdavik.BasicApp.CurrentDocument { Document = doc });
            var console = new Lines();
            // One Lines object serves as both console and error handler, so prompts and errors end
            // up in the same list.
            Central.Instance.Set(Sole.Console, (IConsole)console);
            Central.Instance.Set(Sole.ErrorHandler, (IErrorHandler)console);
            Central.Instance.Set(Sole.Translator, (ILocalizeString)new Texts());

            // The file is written to the temp folder under a fixed name and is not deleted
            // afterwards.
            var file = Path.Combine(Path.GetTempPath(), "kreditspiegel-kredite.xlsx");
            using (var wb = new XLWorkbook())
            {
                var ws = wb.AddWorksheet("Kredite");
                // The rows go to sheet rows 3 and 4, so the XYZ currency of the second row sits in
                // cell G4.
                var rows = new[] { Zeile("Darlehen A", "Annuität", "EUR"), Zeile("Darlehen B", "Annuität", "XYZ") };
                for (int r = 0; r < rows.Length; r++)
                    for (int c = 0; c < 39; c++) ws.Cell(3 + r, c + 1).Value = XLCellValue.FromObject(rows[r][c]);
                wb.SaveAs(file);
            }

            // The command "ImportKredite" (RIKOCommands) runs ImportKredite.ImportExcel: the user leaves the file
            // dialog (no Excel is open), opens the file in the table dialog, picks the sheet and keeps the range A3:AM7.
            Exception failure = null;
            // The import shows modal WinForms dialogs, so it runs on its own STA thread. A
            // WinForms timer on that same thread drives the dialogs.
            var thread = new Thread(() =>
            {
                try
                {
                    var timer = new System.Windows.Forms.Timer { Interval = 200 };
                    timer.Tick += (s, e) =>
                    {
                        // Every 200 ms, each visible form is handled. The table dialog gets the
                        // file opened, the first child of the last tree node selected, and OK
                        // pressed; any other form is closed.
                        foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList())
                            if (f is SelectExcelTable sel)
                            {
                                sel.OpenFile(file);
                                var tree = (TreeView)sel.Controls.Find("TreeView1", true)[0];
                                tree.SelectedNode = tree.Nodes[tree.Nodes.Count - 1].Nodes[0];
                                ((Button)sel.Controls.Find("OK", true)[0]).PerformClick();
                            }
                            else f.Close();
                    };
                    timer.Start();
                    // Blocks until the import finishes. The timer's ticks are handled by the modal
                    // dialogs' message loops on this thread.
                    ImportKredite.ImportExcel();
                    timer.Stop();
                }
                catch (Exception ex) { failure = ex; }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            // Waits at most 60 seconds. A dialog left open would otherwise block the test run.
            Assert.True(thread.Join(60000), "import hangs");
            Assert.Null(failure);

            // Single requires that exactly one credit was imported: the EUR row.
            var k = doc.Get(KS.Kredite).kredite.Single();
            Assert.Equal("Darlehen A", k.bezeichnung);
            Assert.Equal(100000, k.nominal);
            Assert.Equal("Hausbank", k.bank);
            Assert.Equal(new DateTime(2024, 12, 31), k.Kreditphasen.ende);
            Assert.Equal(5000, k.Kreditphasen.Zinsaufwand(Jahr(2020), null), 4);
            // the row with an unknown currency is reported and left out
            Assert.StartsWith("Fehler in G4, Zeile ignoriert", Assert.Single(console.Prompts));
        }

        /// <summary>
        /// Running the static constructor of NavBase.Program registers the program's services in
        /// Central.
        /// </summary>
        static void RuntimeHelpersRun() => System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
    }
}
