/*
 * Tests the one-year frames with a 10 % normal uncertainty on sales. Dokument builds a
 * configuration with a Basis section of positions and a Sim section whose Vorjahresumsatz reads
 * umsatz[-1]. It declares fluctuations on sales and material with material as a variable share of
 * sales. It then returns a document with one actual and one plan year at sales 1000 and material
 * 600, half of the material being variable. Simuliere runs a frame 4000 times with a fixed seed,
 * and each test checks EBIT's mean, spread or quantile against the closed-form value given in its
 * comment.
 */
using System;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.GlobalRes;
using Evdavik.Intern;
using Evdavik.Services;
using norlebex.Risiken;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>
    /// An empty ApplicationSettingsBase subclass, used as the settings store when Central has none
    /// yet.
    /// </summary>
    class SchwankungTestSettings : System.Configuration.ApplicationSettingsBase { }

    /// <summary>037's one-year frames (SingleYear, Incremental) with a planning uncertainty on the sales.</summary>
    public class SchwankungTests
    {
        static JAConfig.JAData D(string name, string formula = null) => new JAConfig.JAData { name = name, formula = formula };

        /// <summary>One actual and one plan year; the sales fluctuate (normal, 10 %), material is variable by 50 %.</summary>
        internal static IDocument Dokument()
        {
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
            var central = Central.Instance;
            if (central.Settings() == null)
            {
                central.SetInformation(new StandaloneServiceInformation<ISettingsRegister>(My.SettingsRegister, () => new My()));
                My.SetSettings(central, new SchwankungTestSettings());
            }
            if (central.Settings().Get<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName) == null)
                My.AddDefinition(new UserSettingsDefinition<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName.Name, SettingsScope.User, new Evdavik.Sim.QuantilManager()));
            var qm = central.Settings().Get<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName);
            // EBIT is added to the quantile definitions once, which the limit test relies on when
            // it reads Quantilwert(0.05).
            if (!qm.List.Cast<Evdavik.Sim.QuantilDefinition>().Any(q => q.Name == "EBIT"))
                qm.AddDefinition(new Evdavik.Sim.QuantilDefinition("EBIT", true, true, false, false, false, false));
            // Entries with '=' become formula positions, e.g. "EBIT=umsatz-materialaufwand";
            // formulas contain no spaces because the list is split on ' '.
            const string positionen = "umsatz materialaufwand EBIT=umsatz-materialaufwand ErgebnisVorSteuer=EBIT steuersatz EuESteuern=ErgebnisVorSteuer*steuersatz "
                + "Gewinn=EBIT EBITDA fremdkapital Jahresueberschuss eigenkapitalbilanziell verzinslicheVerbindlichkeiten verbindlichkeitenLuL sonstigeraufwand cashflow bilanzsumme FinanzratingPD "
                + "FreeCashflow=ErgebnisVorSteuer-EuESteuern GKR_ROCE betriebsnotwendigesVermoegenCE eigenkapitalquote unsichereAusschuettung FesteAusschuettung Gewinnvortrag EigenkapitalrenditeNachSteuern "
                + "eigenkapital liquideMittel verbindlichkeitenBanken verbindlichkeitenBankenGesamt zinsaufwendungen ImpliziterZinssatz bilanzgewinn nettobankverbindlichkeiten pensionsrueckstellungen aoaufwendungen";
            // the simulation section reads the previous year (compiled period class with its predecessor)
            var cfg = new teldarel.MJPlanung.JAConfigN
            {
                DatenList = new[] { new JAConfig.DataSection { name = "Basis", data = positionen.Split(' ').Select(n => n.Contains("=") ? D(n.Split('=')[0], n.Split('=')[1]) : D(n)).ToArray() }, new JAConfig.DataSection { name = "Sim", data = new[] { D("Vorjahresumsatz", "umsatz[-1]") } } },
            };
            // Both sales and material get a normal fluctuation acting on their own position.
            cfg.Wirkungsdefinition.schwankungen = new[] { "umsatz", "materialaufwand" }.Select(n => new SchwankungsDefinition { NameText = n, Normal = true, wirkungen = new[] { new WirkungsPosition { Position = n } } }).ToArray();
            // Material is declared as a variable share of sales, which lets its value follow the
            // sales draw.
            cfg.Wirkungsdefinition.Shares = new[] { new VarAnteilShare { ShareOfText = "umsatz", varanteile = new[] { new VarAnteilMengeDefinition { NameText = "materialaufwand" } } } };
            teldarel.MJPlanung.JAConfig.Instance = cfg;
            GlobalTemplates.Templates = TemplateLoader.Build(cfg);
            var t = new DocTemplate();
            t.RegisterExtension(new teldarel.uprofil.data.JAExtension());
            t.RegisterExtension(new teldarel.uprofil.data.ACExtension());
            t.RegisterExtension(new RisikoExtension());
            var doc = new XMLBasedDocument(t);
            var ist = doc.Get(JA.ISTJAHRESABSCHLUESSE); ist.Clear(true); // in place of the new document's year
            // Actual year 2025: sales 1000, material 600, so EBIT = 400.
            var ja = ist.CreateJahresabschluss(); ja["umsatz"] = 1000; ja["materialaufwand"] = 600; ja.enddate = new DateTime(2025, 12, 31); ist.Add(ja);
            var plan = doc.Get(JA.PLANJAHRESABSCHLUESSE); plan.Clear(true);
            // The single plan year, 2026, repeats 1000 and 600, so the expected EBIT stays 400.
            var p = plan.CreateJahresabschluss(); p["umsatz"] = 1000; p["materialaufwand"] = 600; p.enddate = new DateTime(2026, 12, 31); plan.Add(p);
            var pp = doc.Get(JA.PLANPARAMETER);
            pp.Planungsunsicherheiten.Add(new Planungsunsicherheit { name = "umsatz", period = 0, Normal = 0.1 });
            pp.PosVariableAnteile = new VarAnteile();
            // Half the material varies with sales: material = 600 (1 + 0.5 (f - 1)) for a sales
            // factor f.
            pp.PosVariableAnteile.Werte["materialaufwand"] = 0.5;
            return doc;
        }

        static Evdavik.Sim.Findings Simuliere(SimulationFrame frame, IDocument doc)
        {
            Central.Instance.Get(Evdavik.Destiny.Randomizer.Key).Seed = "4711";
            // Runs the given frame 4000 times on the document, asking for the 0.05 level.
            var run = new RunSimulation(frame, doc, new Evdavik.Framework.Simulation.SimSettings(4000, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.05 })));
            run.Run();
            Assert.Null(run.Error);
            return run.Ergebnisse;
        }

        [Fact]
        public void SingleYearFrameDrawsTheSalesAndTheVariableCostsFollow()
        {
            // EBIT = 1000 f - 600 (1 + 50 % (f - 1)) = 400 + 700 (f - 1), f ~ N(1, 10 %)
            var ebit = Simuliere(new EinjahresFrame(), Dokument()).Result["EBIT"];
            // Mean 400, and the spread is 700 × 10 % = 70; the ranges allow about ±4 for sampling
            // noise.
            Assert.InRange(ebit.mw, 396, 404);
            Assert.InRange(ebit.mabw, 66, 74);
        }

        [Fact]
        public void IncrementalFrameKeepsTheSalesBelowTheirLimit()
        {
            var doc = Dokument();
            // Begrenzung 0.05 caps the sales factor at 1.05, i.e. z = (f - 1) / 0.1 at most 0.5.
            doc.Get(JA.PLANPARAMETER).Planungsunsicherheiten[0].Begrenzung = 0.05;
            // f <= 1.05: EBIT at most 435; the cut upside lowers the mean to 400 + 70 E[min(z, 0.5)] = 386
            var ebit = Simuliere(new IncrementalFrame(), doc).Result["EBIT"];
            // E[min(z, 0.5)] = -(φ(0.5) - 0.5 (1 - Φ(0.5))) ≈ -(0.352 - 0.154) = -0.198, so the
            // mean is 400 + 70 × (-0.198) ≈ 386.
            Assert.InRange(ebit.mw, 382, 390);
            // The lower tail is not capped: 400 - 1.645 × 70 ≈ 285, below 300.
            Assert.True(ebit.Quantilwert(0.05) < 300);
        }

        [Fact]
        public void CorrelatedUncertaintiesMoveTogether()
        {
            var doc = Dokument();
            var pp = doc.Get(JA.PLANPARAMETER);
            // Without the variable share, material no longer follows the sales draw and only its
            // own uncertainty moves it.
            pp.PosVariableAnteile = null;
            pp.Planungsunsicherheiten.Add(new Planungsunsicherheit { name = "materialaufwand", period = 0, Normal = 0.1 });
            // Correlation 0.9 between the two factors; sd = sqrt(10000 + 3600 - 10800) =
            // sqrt(2800) ≈ 53, against sqrt(13600) ≈ 117 uncorrelated.
            pp.Korrelation.Set("umsatz", "materialaufwand", 0.9);
            // EBIT = 1000 f1 - 600 f2: sd = sqrt(100^2 + 60^2 - 2 * 0.9 * 100 * 60) = 53 (117 uncorrelated)
            var ebit = Simuliere(new EinjahresFrame(), doc).Result["EBIT"];
            Assert.InRange(ebit.mabw, 49, 57);
        }
    }
}
