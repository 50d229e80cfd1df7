/*
 * Tests the company-value module: the UWert frame's simulation setup, a full run and what it
 * leaves in the document, and the result tables of the valuation reports. It also covers the
 * investigation graph, the static multiplier valuation, the discount classes and the risk
 * measures. Dokument prepares process-wide settings: a settings register and the result names in
 * the QuantilManager. It also builds a JA configuration from a compact position string and creates
 * a document with one actual year and one plan year through five extensions. Simuliert runs the
 * frame on that document through RunSimulation and asserts that no error was reported. The
 * discount and risk-measure tests need no document.
 */
using System;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.GlobalRes;
using Evdavik.Intern;
using Evdavik.Services;
using norlebex.UWert;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>
    /// Empty settings class, handed to My.SetSettings when Central has no settings yet.
    /// </summary>
    class UWertTestSettings : System.Configuration.ApplicationSettingsBase { }

    /// <summary>084 norlebex.UWert: the company-value simulation frame, discounting and the risk measures of the valuation.</summary>
    public class UWertTests
    {
        static JAConfig.JAData D(string name, string formula = null) => new JAConfig.JAData { name = name, formula = formula };

        /// <summary>A small document: one actual and one plan year, the valuation's default parameters.</summary>
        static IDocument Dokument()
        {
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
            var central = Central.Instance;
            // Settings are installed once per process; later calls find them already present.
            if (central.Settings() == null)
            {
                central.SetInformation(new StandaloneServiceInformation<ISettingsRegister>(My.SettingsRegister, () => new My()));
                My.SetSettings(central, new UWertTestSettings());
            }
            // the program's settings: the "Results" the simulation reports (the valuation reads these)
            var name = Evdavik.Sim.QuantilManager.DefaultSettingsName;
            // The default QuantilManager entry and each result name are added only when missing,
            // so repeated calls create no duplicates.
            if (central.Settings().Get<Evdavik.Sim.QuantilManager>(name) == null)
                My.AddDefinition(new UserSettingsDefinition<Evdavik.Sim.QuantilManager>(name.Name, SettingsScope.User, new Evdavik.Sim.QuantilManager()));
            var qm = central.Settings().Get<Evdavik.Sim.QuantilManager>(name);
            foreach (var n in "EBIT Bilanzgewinn eigenkapital fremdkapital verzinslicheVerbindlichkeiten ImpliziterZinssatz nettobankverbindlichkeiten pensionsrueckstellungen eigenkapitalquote betriebsnotwendigesVermoegenCE".Split(' '))
                if (!qm.List.Cast<Evdavik.Sim.QuantilDefinition>().Any(q => q.Name == n))
                    qm.AddDefinition(new Evdavik.Sim.QuantilDefinition(n, true, true, false, false, false, false));
            // Space-separated items: name=formula makes a computed item, e.g. FreeCashflow =
            // ErgebnisVorSteuer - EuESteuern; every other name is an entered value.
            const string positionen = "umsatz materialaufwand EBIT=umsatz-materialaufwand ErgebnisVorSteuer=EBIT steuersatz EuESteuern=ErgebnisVorSteuer*steuersatz "
                + "Gewinn=EBIT EBITDA fremdkapital Jahresueberschuss eigenkapitalbilanziell verzinslicheVerbindlichkeiten verbindlichkeitenLuL sonstigeraufwand cashflow bilanzsumme FinanzratingPD "
                + "FreeCashflow=ErgebnisVorSteuer-EuESteuern GKR_ROCE betriebsnotwendigesVermoegenCE eigenkapitalquote unsichereAusschuettung FesteAusschuettung Gewinnvortrag EigenkapitalrenditeNachSteuern eigenkapital liquideMittel verbindlichkeitenBanken verbindlichkeitenBankenGesamt zinsaufwendungen ImpliziterZinssatz bilanzgewinn nettobankverbindlichkeiten pensionsrueckstellungen";
            var cfg = new teldarel.MJPlanung.JAConfigN
            {
                DatenList = new[] { new JAConfig.DataSection { name = "Basis", data = positionen.Split(' ').Select(n => n.Contains("=") ? D(n.Split('=')[0], n.Split('=')[1]) : D(n)).ToArray() } },
            };
            // The templates are global and are set before the document is created.
            GlobalTemplates.Templates = TemplateLoader.Build(cfg);
            var t = new DocTemplate();
            t.RegisterExtension(new teldarel.uprofil.data.JAExtension());
            t.RegisterExtension(new teldarel.uprofil.data.ACExtension());
            t.RegisterExtension(new norlebex.Risiken.RisikoExtension());
            t.RegisterExtension(new norlebex.Unternehmen.AllgExtension());
            t.RegisterExtension(new UWExtension());
            var doc = new XMLBasedDocument(t);
            var ist = doc.Get(JA.ISTJAHRESABSCHLUESSE); ist.Clear(true); // in place of the new document's year
            // Actual year: umsatz 1000 and materialaufwand 600, so EBIT 400.
            var ja = ist.CreateJahresabschluss(); ja["umsatz"] = 1000; ja["materialaufwand"] = 600; ja.enddate = new DateTime(2025, 12, 31); ist.Add(ja);
            var plan = doc.Get(JA.PLANJAHRESABSCHLUESSE); plan.Clear(true);
            // Plan year: 1100 and 650, so EBIT 450, the payment base the run's FreeCashflow check
            // expects.
            var p = plan.CreateJahresabschluss(); p["umsatz"] = 1100; p["materialaufwand"] = 650; p.enddate = new DateTime(2026, 12, 31); plan.Add(p);
            new UWDocument(doc).UWParameter.Boersenwert = 2000; // the market value of equity the default (market-oriented) WACC weighs with
            return doc;
        }

        /// <summary>
        /// The same settings values are passed to RunSimulation below, so setup and run agree.
        /// </summary>
        static Evdavik.Sim.SimSetup Setup(IDocument doc) =>
            new UWertFrame().CreateSetup(doc, new Evdavik.Framework.Simulation.SimSettings(100, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.95 })));

        [Fact]
        public void FrameSimulatesThePlanYearsAndTheGrowthYearsToTheTerminalValue()
        {
            var doc = Dokument();
            var setup = Setup(doc);
            // one alternative: 1 plan year + phase 1 (5 years) + max(duration 1, phase 1) growth years
            Assert.Equal(1, setup.MaxAlternatives);
            // 1 + 5 + max(1, 5) = 11 periods.
            Assert.Equal(11, setup.MaxPeriods);
            Assert.True(setup.Component.Contains("UW") && setup.Component.Contains("Endwert") && setup.Component.Contains("Normalizer"));
            Assert.False(setup.Component.Contains("Kredite"));
            // "Nur Planjahre simulieren": the plan years only
            UWertFrame.NPS = true;
            try { Assert.Equal(1, Setup(doc).MaxPeriods); }
            finally { UWertFrame.NPS = false; }
        }

        /// <summary>The document after a run of the UWert frame as the program starts it (RunSimulation).</summary>
        static IDocument Simuliert()
        {
            var doc = Dokument();
            var run = new RunSimulation(new UWertFrame(), doc, new Evdavik.Framework.Simulation.SimSettings(100, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.95 })));
            run.Run();
            // Every test built on Simuliert stops here if the run reported an error.
            Assert.Null(run.Error);
            return doc;
        }

        [Fact]
        public void SimulationLeavesItsFindingsInTheDocument()
        {
            var doc = Simuliert();
            var f = new UWDocument(doc).Sim;
            // the plan year and the growth years up to the terminal value, as the frame set them up
            Assert.Equal(11, f.MaxPeriods);
            // the payment base of the plan year: 1100 - 650, no tax rate planned, no risks
            Assert.Equal(450, f.Result["FreeCashflow", 0, 0].mw, 6);
            // growth years are taxed with the valuation's rates
            Assert.True(f.Result["FreeCashflow", 1, 0].mw < f.Result["Gewinn", 1, 0].mw);
        }

        /// <summary>The catalogue's rating constants (TELDAREL.RConst): the reports classify the default probability with them.</summary>
        class RConst : Evdavik.Framework.Katalog.IKatalog
        {
            /// <summary>
            /// Two empty ratio sets and one scale S: default probabilities below 0.01 rate A, and
            /// those below 1 rate B.
            /// </summary>
            static readonly RatingConstants c = new RatingConstants
            {
                constants = new[] { new RatingKennzahlen { kennzahlen = new RatingKennzahl[0] }, new RatingKennzahlen { kennzahlen = new RatingKennzahl[0] } },
                RatingScales = new[] { new RatingScale { name = "S", PoDFein = new[] { new RatingClass { rating = "A", lowerthan = 0.01 }, new RatingClass { rating = "B", lowerthan = 1 } } } },
            };
            public T Get<T>(string name) where T : class => name == "TELDAREL.RConst" ? c as T : null;
            public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
            public bool ContainsElement(string key) => key == "TELDAREL.RConst";
            public void AddRange(System.Collections.Generic.IEnumerable<Evdavik.Framework.Katalog.IKatalogElement> elements) { }
            public void Add(Evdavik.Framework.Katalog.IKatalogElement element) { }
            public void Clear() { }
            public Evdavik.Framework.Katalog.IKatalogElement this[IDType<Cat> key] => null;
            public System.Collections.Generic.IEnumerable<Evdavik.Framework.Katalog.IKatalogElement> Elements => new Evdavik.Framework.Katalog.IKatalogElement[0];
        }

        [Fact]
        public void ValuationReportsRenderFromAFinishedRun()
        {
            var doc = Simuliert();
            // RConst is installed only when the current catalogue lacks TELDAREL.RConst, since
            // another test may already have set one.
            if (Central.Instance.Get(Sole.Catalog)?.ContainsElement("TELDAREL.RConst") != true) Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)new RConst());
            // the program finds the four reports in the catalogue "Report" of norlebex.UWert.Reports
            var reports = typeof(norlebex.UWert.Reports.BewertungsReport).Assembly.GetTypes()
                .Where(t => t.GetCustomAttributes(typeof(Evdavik.Infrastructure.Attributes.ReportAttribute), false).Any()).Select(t => t.Name).OrderBy(n => n);
            // Report types are found by their ReportAttribute in the reports assembly and compared
            // sorted by name.
            Assert.Equal(new[] { "BewertungsReportRisikoprofil", "BewertungsReportSAQ", "BewertungsReportVariationskoeffizient", "BewertungsReportWACC" }, reports);
            // their result tables (the reports' MS chart needs Windows: Mono's DataVisualization is not implemented)
            var uw = new UWDocument(doc);
            // One outcome definition per report, each with its formulas for alternative 0; index 2
            // is the risk-profile table.
            var tables = new norlebex.UWert.Reports.OutcomeReportDefinition[]
            {
                new norlebex.UWert.Reports.OutcomeReport1WACC(uw, new norlebex.UWert.Reports.FormulasWACC(uw, 0)),
                new norlebex.UWert.Reports.OutcomeReport1SAQ(uw, new norlebex.UWert.Reports.FormulasSAQ(uw, 0)),
                new norlebex.UWert.Reports.OutcomeReportBewertungsparameter(uw, new norlebex.UWert.Reports.FormulasRisikoprofil(uw, 0)),
                new norlebex.UWert.Reports.OutcomeReport1(uw, new norlebex.UWert.Reports.FormulasVariationskoeffizient(uw, 0)),
            };
            var text = new string[tables.Length];
            using (var bmp = new System.Drawing.Bitmap(10, 10))
            using (var g = System.Drawing.Graphics.FromImage(bmp))
                for (int i = 0; i < tables.Length; i++)
                {
                    var r = new norlebex.UWert.Reports.RenderOutcomeParameter(tables[i]);
                    r.SetData(uw, 0);
                    r.RenderTable(new Evdavik.Render.RenderLayoutArgs(g, 600, 800, 800, true));
                    text[i] = r.table.TextString('|');
                }
            // a row of a table with its value: present and computed
            string Wert(int table, string label) => text[table].Split('\n').Single(l => l.StartsWith(label)).Substring(label.Length);
            foreach (var i in new[] { 0, 1, 3 }) Assert.DoesNotContain("NaN", Wert(i, "Fundamentaler Unternehmenswert mit Steuereffekten zum Bewertungsstichtag"));
            Assert.DoesNotContain("NaN", Wert(0, "gewichteter Kapitalkostensatz"));
            Assert.DoesNotContain("NaN", Wert(0, "Mehrjahresrisikomenge"));
            Assert.DoesNotContain("NaN", Wert(1, "Risikopreis zum Niveau 95%"));
            // The risk-profile table names its result position instead of showing a number.
            Assert.Equal("||FreeCashflow", Wert(2, "Ergebnisposition").Trim());
            Assert.DoesNotContain("NaN", Wert(3, "Variationskoeffizient"));
        }


        /// <summary>Over-indebted in every run (abort condition "Ueberschuldung"): the WACC report's default probability up to the terminal value is 100 %, cumulated and per year.</summary>
        [Fact]
        public void CertainDefaultIsACertainDefaultEveryYear()
        {
            var doc = Dokument();
            // The abort condition and negative eigenkapital in every plan year make each run end
            // over-indebted.
            doc.Get(Evdavik.Aggr.SimResult.AC).AbortCondition = "Ueberschuldung";
            foreach (var ja in doc.Get(JA.PLANJAHRESABSCHLUESSE)) ja["eigenkapital"] = -100;
            new RunSimulation(new UWertFrame(), doc, new Evdavik.Framework.Simulation.SimSettings(100, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.95 }))).Run();
            // The catalogue is checked after the run, right before the report needs its rating
            // constants.
            if (Central.Instance.Get(Sole.Catalog)?.ContainsElement("TELDAREL.RConst") != true) Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)new RConst());
            var uw = new UWDocument(doc);
            var r = new norlebex.UWert.Reports.RenderOutcomeParameter(new norlebex.UWert.Reports.OutcomeReport1WACC(uw, new norlebex.UWert.Reports.FormulasWACC(uw, 0)));
            r.SetData(uw, 0);
            using (var bmp = new System.Drawing.Bitmap(10, 10))
            using (var g = System.Drawing.Graphics.FromImage(bmp))
                r.RenderTable(new Evdavik.Render.RenderLayoutArgs(g, 600, 800, 800, true));
            var rows = r.table.TextString('|').Split('\n');
            // Both rows' last cell must equal 1.0 formatted as 0.0% in the current culture, i.e.
            // 100.0%.
            foreach (var label in new[] { "Kumulierte Ausfallwahrscheinlichkeit", "Durchschnittliche jährliche Ausfallwahrscheinlichkeit" })
                Assert.Equal(1.0.ToString("0.0%"), rows.Single(l => l.StartsWith(label)).Split('|').Last().Trim());
        }

        [Fact]
        public void InvestigateShowsTheCalculationGraphOfTheRiskPremium()
        {
            var node = new norlebex.UWert.Reports.InvestigateNode { Document = Simuliert() };
            var view = (Investigator.InvestigateControl)node.control();
            // The graph is built by SetInput before NodeMap and Edges are read.
            view.SetInput(view.di);
            // the risk premium of mix 0 and the values it is computed from, linked by edges
            Assert.Contains("WACC", view.Graph.NodeMap.Keys);
            Assert.Contains("DivRisikomenge", view.Graph.NodeMap.Keys);
            Assert.NotEmpty(view.Graph.Edges);
        }

        /// <summary>The static valuation's purchase price the EBIT finances: without EBIT and without net bank debt nothing is financed.</summary>
        [Fact]
        public void StaticFinancingWithoutEBITIsZero()
        {
            var doc = Dokument();
            doc.Get(JA.ISTJAHRESABSCHLUESSE).letzter()["materialaufwand"] = 1000; // EBIT 0
            var uw = new UWDocument(doc);
            var m = uw.UWParameter.Multiplikator; m.MUmsatz = 1; m.MGewinnNachSteuern = 0; m.ZDGMax = 2; // value: the sales 1000
            string msg = null;
            // The static valuation must return exactly 0 for this document.
            Assert.Equal(0, new UWMultiplikatorStatisch(uw, 0).PEFinanzierungStatisch(ref msg));
        }

        [Fact]
        public void ConstantDiscountCompoundsOverTheYears()
        {
            // Factor 1.1 per year, and year 0 already applies one: 110 / 1.1 = 100, then in year
            // 1, 121 / 1.21 = 100.
            var d = new DiskontConstant(1.1);
            d.StepTo(0);
            Assert.Equal(100, d.Diskont(110), 9);
            d.StepTo(1);
            Assert.Equal(100, d.Diskont(121), 9);
            // a jump computes the factor directly: year 3 is 1.1^4
            d.StepTo(3);
            // 1.1^4 is about 1.4641, while EinzelDiskontFaktor gives the single rate 0.1.
            Assert.Equal(Math.Pow(1.1, 4), d.CurrentDiskontFaktor(1), 9);
            Assert.Equal(0.1, d.EinzelDiskontFaktor(1, 3), 9);
        }

        [Fact]
        public void NegativePaymentsAreDiscountedWithTheCorrectedRate()
        {
            // 8 % for positive payments; negative ones at 1 + 2 * 5 % - 8 % = 1.02
            var d = new DiskontConstant1Neg(0.08, 0.05);
            // After steps 0 and 1, two factors apply: 108 * 1.08 / 1.08^2 = 100 and -102 * 1.02 /
            // 1.02^2 = -100.
            d.StepTo(0);
            d.StepTo(1);
            Assert.Equal(100, d.Diskont(108 * 1.08), 9);
            Assert.Equal(-100, d.Diskont(-102 * 1.02), 9);
            // For a negative sign the single rate is the corrected 0.02.
            Assert.Equal(0.02, d.EinzelDiskontFaktor(-1, 1), 9);
            // going back starts again at year 0
            d.StepTo(0);
            // Only one factor, 1.08, is left after stepping back to 0.
            Assert.Equal(1.08, d.CurrentDiskontFaktor(1), 9);
        }

        [Fact]
        public void RiskMeasuresOfANormalDistribution()
        {
            Assert.IsType<RisikomassVaR>(Risikomass.CreateRisikomass(RisikomassTyp.none));
            // VaR at 5 %: the negative 5 % quantile, 1.645 standard deviations below a zero mean
            Assert.Equal(1.6449, Risikomass.CreateRisikomass(RisikomassTyp.var).Normal(0.05, 0, 1), 3);
            // CVaR: the mean of the tail, phi(1.645) / 5 %
            Assert.Equal(2.0627, Risikomass.CreateRisikomass(RisikomassTyp.cvar).Normal(0.05, 0, 1), 3);
            // With no spread the tail mean is the mean 3, so CVaR is -3.
            Assert.Equal(-3, Risikomass.CreateRisikomass(RisikomassTyp.cvar).Normal(0.05, 3, 0), 9);
            var sd = Risikomass.CreateRisikomass(RisikomassTyp.stdabw);
            // The standard deviation takes no level and returns the spread 7 whatever the level
            // and mean.
            Assert.False(sd.MitNiveau());
            Assert.Equal(7, sd.Normal(0.05, 3, 7), 9);
        }

        [Fact]
        public void RiskMeasuresWithoutSpreadAreTheirLimit()
        {
            // the quantile is the mean: VaR is minus the mean, the distance of mean and quantile (DVaR) is 0
            Assert.Equal(-3, Risikomass.CreateRisikomass(RisikomassTyp.var).Normal(0.05, 3, 0), 9);
            Assert.Equal(0, Risikomass.CreateRisikomass(RisikomassTyp.dvar).Normal(0.05, 3, 0), 9);
        }

        [Fact]
        public void RiskAmountsOfARiskBaseTheRunDidNotRecordAreUnknown()
        {
            var uw = new UWDocument(Simuliert());
            // Jahresueberschuss is a configured item, but the year-0 one-year risk amount based on
            // it must be NaN rather than a number.
            uw.UWParameter.risikobezug = "Jahresueberschuss";
            Assert.True(double.IsNaN(new Risikomengen(uw, uw.SimResultAlternative(0), false).EinjahresRisikomenge(0)));
        }
    }
}
