/*
 * Restructuring simulation and report tests. Dokument prepares the process-wide state: settings
 * with a gezKapital quantile, a stub catalogue, a plan-position configuration and templates, a
 * risk-factor definition with its processes, and the current document. It returns a document with
 * one actual year, two plan years, an overdraft, a loan and a 10 % sales uncertainty. Simuliere
 * runs SanierungsFrame on that document with a fixed seed and returns its Findings. Each test
 * calls Dokument first because it rewrites the static configuration, then either simulates,
 * renders a report node or fills a form.
 */
using System;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.GlobalRes;
using Evdavik.Intern;
using Evdavik.Services;
using norlebex.Sanierung;
using norlebex.Sanierung.Kredite;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>
    /// An empty ApplicationSettingsBase subclass, used as the settings store when Central has none
    /// yet.
    /// </summary>
    class SanierungTestSettings : System.Configuration.ApplicationSettingsBase { }

    /// <summary>076/077 restructuring: the simulation frame SaniYear (without / with restructuring) and its reports.</summary>
    public class SanierungTests
    {
        /// <summary>The catalogue elements the frame reads: risk-factor setup, rating constants, overdraft key figures.</summary>
        class Katalog : Evdavik.Framework.Katalog.IKatalog
        {
            /// <summary>
            /// Risk-factor configuration with an empty definition list, returned for "NORLEBEX.RF".
            /// </summary>
            readonly norlebex.Risikofaktor.RFConfiguration rf = new norlebex.Risikofaktor.RFConfiguration { definitions = new norlebex.Risikofaktor.RFList() };
            /// <summary>
            /// Two rating-constant sets with no key figures and one scale "S": a default
            /// probability below 0.01 rates A, below 1 rates B.
            /// </summary>
            readonly RatingConstants rc = new RatingConstants
            {
                constants = new[] { new RatingKennzahlen { kennzahlen = new RatingKennzahl[0] }, new RatingKennzahlen { kennzahlen = new RatingKennzahl[0] } },
                RatingScales = new[] { new RatingScale { name = "S", PoDFein = new[] { new RatingClass { rating = "A", lowerthan = 0.01 }, new RatingClass { rating = "B", lowerthan = 1 } } } },
            };
            /// <summary>
            /// One overdraft key figure on "Finanzrating" with default bounds 1 and 5.
            /// </summary>
            readonly norlebex.KreditSpiegel.DispoKennzahlen dispo = new norlebex.KreditSpiegel.DispoKennzahlen { Kennzahlen = new[] { new norlebex.KreditSpiegel.DispoKennzahl { member = "Finanzrating", UntergrenzeDefault = 1, ObergrenzeDefault = 5 } } };
            /// <summary>
            /// Lookup by exact name for the three elements; any other name gives null, and because
            /// of the as-cast a T that does not match the element also gives null.
            /// </summary>
            public T Get<T>(string name) where T : class => name == "NORLEBEX.RF" ? rf as T : name == "TELDAREL.RConst" ? rc as T : name == "NORLEBEX.Dispo" ? dispo as T : null;
            /// <summary>
            /// Keyed lookups go through the key's Name, so they hit the same three names.
            /// </summary>
            public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
            /// <summary>
            /// Tests presence through Get&lt;object&gt;, so only the three known names count as
            /// contained.
            /// </summary>
            public bool ContainsElement(string key) => Get<object>(key) != null;
            /// <summary>
            /// Adding and clearing do nothing, and the indexer and Elements expose nothing, so the
            /// catalogue holds exactly the three fixed elements.
            /// </summary>
            public void AddRange(System.Collections.Generic.IEnumerable<Evdavik.Framework.Katalog.IKatalogElement> elements) { }
            public void Add(Evdavik.Framework.Katalog.IKatalogElement element) { }
            public void Clear() { }
            public Evdavik.Framework.Katalog.IKatalogElement this[IDType<Cat> key] => null;
            public System.Collections.Generic.IEnumerable<Evdavik.Framework.Katalog.IKatalogElement> Elements => new Evdavik.Framework.Katalog.IKatalogElement[0];
        }

        /// <summary>
        /// Builds a plan position; with a formula it is computed from other positions, without one
        /// it is an input.
        /// </summary>
        static JAConfig.JAData D(string name, string formula = null) => new JAConfig.JAData { name = name, formula = formula };

        /// <summary>One actual and two plan years, the restructuring extensions of the program (Sanierung, SaniKredite).</summary>
        internal static IDocument Dokument()
        {
            // Runs NavBase.Program's static constructor, so program-wide static setup is done
            // before anything below reads it.
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
            var central = Central.Instance;
            // Settings are installed only when Central has none, so later calls in the same
            // process reuse the first store.
            if (central.Settings() == null)
            {
                central.SetInformation(new StandaloneServiceInformation<ISettingsRegister>(My.SettingsRegister, () => new My()));
                My.SetSettings(central, new SanierungTestSettings());
            }
            // The quantile manager definition and the gezKapital quantile are each added only when
            // missing, so repeated calls do not duplicate them.
            if (central.Settings().Get<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName) == null)
                My.AddDefinition(new UserSettingsDefinition<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName.Name, SettingsScope.User, new Evdavik.Sim.QuantilManager()));
            var qm = central.Settings().Get<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName);
            if (!qm.List.Cast<Evdavik.Sim.QuantilDefinition>().Any(q => q.Name == "gezKapital"))
                qm.AddDefinition(new Evdavik.Sim.QuantilDefinition("gezKapital", true, true, false, false, false, false));
            central.Set(Sole.Catalog, (IReadOnlyCatalog)new Katalog());
            // Space-separated positions; an entry with '=' becomes a formula position, e.g.
            // "EBIT=EBITDA-abschreibungen" gives name EBIT and formula EBITDA-abschreibungen.
            // Formulas therefore contain no spaces.
            const string positionen = "umsatz materialaufwand sonstigeraufwand EBITDA=umsatz-materialaufwand-sonstigeraufwand abschreibungen EBIT=EBITDA-abschreibungen zinsaufwendungen ErgebnisVorSteuer=EBIT-zinsaufwendungen steuersatz "
                + "EuESteuern=ErgebnisVorSteuer*steuersatz Jahresueberschuss=ErgebnisVorSteuer-EuESteuern Gewinn=Jahresueberschuss freecashflow=Jahresueberschuss+abschreibungen "
                + "sachanlagen investitionen eigenkapital liquideMittel verbindlichkeitenBanken verbindlichkeitenBankenGesamt fremdkapital verzinslicheVerbindlichkeiten "
                + "pensionsrueckstellungen nettobankverbindlichkeiten betriebsnotwendigesVermoegenCE eigenkapitalquote eigenkapitalquotewirtschaftlichbereinigt finanzrating "
                + "Finanzrating FinanzratingPD ImpliziterZinssatz gezKapital bilanzgewinn aoaufwendungen aoertraege aoErgebnis verbindlichkeitenLuL bilanzsumme "
                + "NonDispoVerbindlichkeitenExtern zinsaufwendungenDispo zinsaufwendungenNonDispo langfristigeBankverbindlichkeiten kurzfristigeBankverbindlichkeiten forderungenLuL sonstPassiva NBVMinderung "
                + "Personalaufwand ImmobileSA mobileSA vorratsvermoegen restlicheAktiva BilanzsummeAktiv rueckstellungen restlichePassiva BilanzsummePassiv";
            var cfg = new teldarel.MJPlanung.JAConfigN
            {
                DatenList = new[] { new JAConfig.DataSection { name = "Basis", data = positionen.Split(' ').Select(n => n.Contains("=") ? D(n.Split('=')[0], n.Split('=')[1]) : D(n)).ToArray() } },
            };
            // positions that take additions: the overdraft's liquidity balancing, damages
            foreach (var n in new[] { "aoaufwendungen", "liquideMittel" })
            {
                // The "Add" attribute is created from a throwaway XmlDocument, since an
                // XmlAttribute needs an owner document.
                var add = new System.Xml.XmlDocument().CreateAttribute("Add");
                add.Value = "true";
                // The section's indexer finds the position by name, and the one-element array
                // replaces its attributes.
                cfg.DatenList[0][n].attributes = new[] { add };
            }
            // Only sales get a fluctuation: normally distributed and acting on the umsatz position
            // itself.
            cfg.Wirkungsdefinition.schwankungen = new[] { new SchwankungsDefinition { NameText = "umsatz", Normal = true, wirkungen = new[] { new WirkungsPosition { Position = "umsatz" } } } };
            teldarel.MJPlanung.JAConfig.Instance = cfg;
            // The templates are built from this configuration and stored globally, so documents
            // created after this line carry these positions.
            GlobalTemplates.Templates = TemplateLoader.Build(cfg);
            var t = new DocTemplate();
            t.RegisterExtension(new teldarel.uprofil.data.JAExtension());
            t.RegisterExtension(new teldarel.uprofil.data.ACExtension());
            t.RegisterExtension(new norlebex.Risiken.RisikoExtension());
            t.RegisterExtension(new norlebex.Risikofaktor.RisikofaktorExtension());
            t.RegisterExtension(new norlebex.Unternehmen.AllgExtension());
            t.RegisterExtension(new norlebex.UWert.UWExtension());
            t.RegisterExtension(new norlebex.KreditSpiegel.KreditspiegelExtension());
            t.RegisterExtension(new SaniExtension());
            t.RegisterExtension(new SaniKreditExtension());
            var doc = new XMLBasedDocument(t);
            // The new document starts with its own actual year; Clear(true) empties the list
            // before the test year is added.
            var ist = doc.Get(JA.ISTJAHRESABSCHLUESSE); ist.Clear(true); // in place of the new document's year
            // Actual year: sales 1000, material 600, other costs 300, so EBITDA = 1000 - 600 - 300
            // = 100; equity 200, net bank debt 500.
            var ja = ist.CreateJahresabschluss(); ja["umsatz"] = 1000; ja["materialaufwand"] = 600; ja["sonstigeraufwand"] = 300; ja["eigenkapital"] = 200; ja["nettobankverbindlichkeiten"] = 500; ja.enddate = new DateTime(2025, 12, 31); ist.Add(ja);
            var plan = doc.Get(JA.PLANJAHRESABSCHLUESSE); plan.Clear(true);
            for (int y = 0; y < 2; y++)
            {
                // Each plan year repeats those figures with gezKapital 100, ending on 31 Dec 2026
                // and 2027.
                var p = plan.CreateJahresabschluss(); p["umsatz"] = 1000; p["materialaufwand"] = 600; p["sonstigeraufwand"] = 300; p["gezKapital"] = 100; p.enddate = new DateTime(2026 + y, 12, 31); plan.Add(p);
            }
            // the program's risk-factor setup: one interest factor, the default process
            Evdavik.TimeSeries.TSSetup.SysDefinitions = new Evdavik.TimeSeries.Data.RFSysDefinitions(new Evdavik.TimeSeries.ITSDef[] {
                new Evdavik.TimeSeries.RFDef { ID = "EUR12M", label = "EUR 12M", group = "zins" } });
            // The definitions delegate returns the one-factor system set just assigned.
            Evdavik.TimeSeries.TSSetup._Definitions = () => Evdavik.TimeSeries.TSSetup.SysDefinitions;
            // The process registries are static, so each process is registered only if its name is
            // not found.
            if (Evdavik.TimeSeries.RFProcess.GetProcess("RandomWalk") == null) Evdavik.TimeSeries.RFProcess.Register(new Evdavik.TimeSeries.RFRandomWalk());
            if (Evdavik.TimeSeries.RFProcess.GetEpsProcess("Normal") == null) Evdavik.TimeSeries.RFProcess.RegisterEps(new Evdavik.TimeSeries.Processes.EpsProcesses.RFNormal());
            if (Evdavik.TimeSeries.RFProcess.GetXProcess("Direct") == null) Evdavik.TimeSeries.RFProcess.RegisterX(new Evdavik.TimeSeries.RFProcessDirect());
            // The default processes name exactly the three registered above.
            Evdavik.TimeSeries.TSSetup.DefaultProcesses = new[] { "RandomWalk", "Normal", "Direct" };
            central.Set(Evdavik.Framework.Simulation.Sole.NiveausRequested, (Evdavik.Framework.Simulation.INiveausRequested)new Evdavik.Sim.NiveauContent());
            central.Set(Only.CurrentDocumentInformation, (IDocumentInformation)new Evdavik.BasicApp.CurrentDocument { Document = doc });
            // a run ends in insolvency when the company becomes illiquid; the credits: an overdraft line and a loan
            doc.Get(SimResult.AC).AbortCondition = "Illiquiditaet";
            var start = new DateTime(2026, 1, 1);
            var kredite = doc.Get(norlebex.KreditSpiegel.KS.Kredite);
            // Overdraft with nominal 300 at 8 % interest and 12 % for overdrawing, on a 30/360
            // calendar; the credit report later expects 300 for it.
            kredite.AddKredit(new norlebex.KreditSpiegel.BaseKredit { id = "KK", bezeichnung = "Kontokorrent", nominal = 300, anfang = start, kalender = "30/360",
                Phasen = new norlebex.KreditSpiegel.KreditPhase[] { new norlebex.KreditSpiegel.PhaseDispo { TotalLength = new norlebex.Divers.DaySpan(10, 0, 0), zins = new norlebex.Risikofaktor.ZinsDefinition(0.08), uezins = new norlebex.Risikofaktor.ZinsDefinition(0.12) } } });
            // Annuity loan with nominal 500 at 5 %, starting on the same day.
            kredite.AddKredit(new norlebex.KreditSpiegel.BaseKredit { id = "D1", bezeichnung = "Darlehen", nominal = 500, anfang = start, kalender = "30/360",
                Phasen = new norlebex.KreditSpiegel.KreditPhase[] { new norlebex.KreditSpiegel.PhaseAnnuitaet { TotalLength = new norlebex.Divers.DaySpan(10, 0, 0), Zinssatz = new norlebex.Risikofaktor.ZinsDefinition(0.05) } } });
            // Sales in plan period 0 get a normal uncertainty of 10 %.
            doc.Get(JA.PLANPARAMETER).Planungsunsicherheiten.Add(new norlebex.Risiken.Planungsunsicherheit { name = "umsatz", period = 0, Normal = 0.1 });
            return doc;
        }

        static Evdavik.Sim.Findings Simuliere(IDocument doc)
        {
            // The fixed seed makes the random draws repeat from run to run, so the assertions stay
            // stable.
            Central.Instance.Get(Evdavik.Destiny.Randomizer.Key).Seed = "4711";
            // Runs SanierungsFrame on the document, asking for the 0.05 level.
            var run = new RunSimulation(new SanierungsFrame(), doc, new Evdavik.Framework.Simulation.SimSettings(500, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.05 })));
            run.Run();
            // The error is checked first, so a failed run fails here rather than on missing
            // results.
            Assert.Null(run.Error);
            return run.Ergebnisse;
        }

        [Fact]
        public void SaniYearSimulatesThePlanWithoutAndWithRestructuring()
        {
            var doc = Dokument();
            // the investor brings 300 of equity, 50 flow to the shareholders
            var sp = doc.Get(Sani.Data).SaniParameter;
            // The investor adds 300 of equity and 50 flows out to the shareholders, so
            // restructuring should raise gezKapital by 300 - 50 = 250.
            sp.EKZInvestor = 300; sp.ZuflussGesellschafter = 50;
            var sim = Simuliere(doc);
            // alternative 0 is the plan without, 1 with restructuring: only 1 gets the capital
            for (int p = 0; p < 2; p++)
                Assert.Equal(250, sim.Result["gezKapital", p, 1].mw - sim.Result["gezKapital", p, 0].mw, 6);
            // the second run values the company with and without restructuring
            Assert.NotNull(sim.Result["UnternehmenswertOhneSanierung", 0, 0]);
            Assert.NotNull(sim.Result["UnternehmenswertMitSanierung", 0, 0]);
            // Likeliness gives a probability, which must lie between 0 and 1.
            Assert.InRange(sim.Likeliness["VerbesserungInvestor", 0, 0].Probability, 0, 1);
        }
    
        [Fact]
        public void CreditValuationReportValuesTheCreditsAfterTheRun()
        {
            var doc = Dokument();
            Simuliere(doc);
            // the node SANIKREDITBEWERTUNG: regular, restructuring and combined credits, transfer price
            var node = new ReportKreditbewertungNode { Document = doc };
            // The render info is created first and then filled by SetData; its first four entries
            // are tables.
            var p = node.CreateRenderInfo(true);
            node.SetData(p);
            var text = new System.Text.StringBuilder();
            // A 10×10 bitmap only supplies a Graphics object, since tables must be laid out by
            // RenderTable before TextString reads them.
            using (var bmp = new System.Drawing.Bitmap(10, 10))
            using (var g = System.Drawing.Graphics.FromImage(bmp))
                for (int i = 0; i < 4; i++)
                {
                    var r = (Evdavik.Render.TableRenderInfo)p[i];
                    r.RenderTable(new Evdavik.Render.RenderLayoutArgs(g, 600, 800, 800, true));
                    // Each table's cells are joined with '|', so a row becomes "label|...|..." and
                    // can be split back into columns.
                    text.AppendLine(r.table.TextString('|'));
                }
            // Both line endings are accepted, since AppendLine and the table text may differ.
            var rows = text.ToString().Split(new[] { "\r\n", "\n" }, StringSplitOptions.None);
            // the regular credits with their value without / with restructuring from the second run:
            // the overdraft is worth its limit (no run defaults)
            var kk = rows.First(x => x.StartsWith("Kontokorrent|")).Split('|');
            // Columns 3 and 4 hold the overdraft's value without and with restructuring; both show
            // its nominal 300.
            Assert.Contains("300", kk[3]);
            Assert.Contains("300", kk[4]);
            Assert.Contains(rows, x => x.StartsWith("Darlehen|"));
        }
    
        [Fact]
        public void PlanReportShowsThePlanWithTheRestructuringMeasures()
        {
            var doc = Dokument();
            doc.Get(Sani.Data).SaniParameter.EKZInvestor = 300;
            // the plan adjustment: sales between -30 % and the plan, expected -10 %
            doc.Get(Basics.DREIECK)["umsatz"].minimum = -0.3;
            // the report "JASanierung": the plan statements and the version with all measures
            var report = new JAPlanungSanierung { Document = doc };
            // The report object is passed as its own render data.
            report.SetData(report);
            var jahre = ((norlebex.uprofil.RenderIstJahresabschluss)report[0]).Jahresabschluesse();
            // the actual year, the original plan (2 years), the plan with the measures: expected sales
            // adjustment and the investor's equity
            Assert.Equal(5, jahre.Length);
            // Actual year, two original plan years at 1000, then two adjusted years at 1000 × (1 -
            // 0.1) = 900, rounded to 6 decimals.
            Assert.Equal(new double[] { 1000, 1000, 1000, 900, 900 }, jahre.Select(j => Math.Round(j["umsatz"], 6)));
            // Skipping the actual year: the original plan keeps gezKapital 100, and the adjusted
            // years add the investor's 300 for 400.
            Assert.Equal(new double[] { 100, 100, 400, 400 }, jahre.Skip(1).Select(j => Math.Round(j["gezKapital"], 6)));
        }

        [Fact]
        public void PlanAdjustmentNodeShowsTheAdjustmentsAndExpectedValues()
        {
            var doc = Dokument();
            doc.Get(Basics.DREIECK)["menge"].minimum = -0.3;
            // as the program on the current document (AllgExtension): the number format of the input forms
            Evdavik.TransferItems.TransferDouble.DefaultFormatString = doc.Get(Allg.CURRENCYChangable).NoText();
            // the node SANIANPASSUNG: one line per plan position, the adjustments of its fluctuation
            var node = new JahresabschlussNode { Document = doc };
            // control() creates the form, which ToForm then fills from the document.
            var form = (norlebex.Sanierung.forms.SaniPlananpassung)node.control();
            node.ToForm();
            // The sales line is looked up by name among the AnpassungLine controls of the first
            // box.
            var umsatz = form.m_boxes[0].Controls.OfType<AnpassungLine>().First(x => x.Name == "umsatz");
            // the sales line: its adjustment (minimum -30 %) and the expected plan value with the measures
            Assert.StartsWith("-30", umsatz.Controls.Find("Minimum", true)[0].Text);
            // The expected value shown is the plan sales of 1000 in the currency format.
            Assert.Equal(doc.Get(Allg.CURRENCYChangable).Format(1000.0), umsatz.Controls.Find("Erwartungswert", true)[0].Text);
        }
}
}
