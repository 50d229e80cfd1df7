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
            if (central.Settings() == null)
            {
                // the program's settings: the "Results" the simulation reports
                central.SetInformation(new StandaloneServiceInformation<ISettingsRegister>(My.SettingsRegister, () => new My()));
                var qm = new Evdavik.Sim.QuantilManager();
                qm.AddDefinition(new Evdavik.Sim.QuantilDefinition("EBIT", true, true, false, false, false, false));
                var r = central.Get<ISettingsRegister>(My.SettingsRegister);
                r.AddDefinition(new UserSettingsDefinition<Evdavik.Sim.QuantilManager>(Evdavik.Sim.QuantilManager.DefaultSettingsName.Name, SettingsScope.User, qm));
                r.SetSettings(central, new UWertTestSettings(), "LocalFileSettingsProvider");
            }
            const string positionen = "umsatz materialaufwand EBIT=umsatz-materialaufwand ErgebnisVorSteuer=EBIT steuersatz EuESteuern=ErgebnisVorSteuer*steuersatz "
                + "eigenkapital liquideMittel verbindlichkeitenBanken zinsaufwendungen ImpliziterZinssatz bilanzgewinn nettobankverbindlichkeiten pensionsrueckstellungen";
            var cfg = new teldarel.MJPlanung.JAConfigN
            {
                DatenList = new[] { new JAConfig.DataSection { name = "Basis", data = positionen.Split(' ').Select(n => n.Contains("=") ? D(n.Split('=')[0], n.Split('=')[1]) : D(n)).ToArray() } },
            };
            GlobalTemplates.Templates = TemplateLoader.Build(cfg);
            var t = new DocTemplate();
            t.RegisterExtension(new teldarel.uprofil.data.JAExtension());
            t.RegisterExtension(new teldarel.uprofil.data.ACExtension());
            t.RegisterExtension(new norlebex.Risiken.RisikoExtension());
            t.RegisterExtension(new UWExtension());
            var doc = new XMLBasedDocument(t);
            var ist = doc.Get(JA.ISTJAHRESABSCHLUESSE);
            var ja = ist.CreateJahresabschluss(); ja["umsatz"] = 1000; ja["materialaufwand"] = 600; ja.enddate = new DateTime(2025, 12, 31); ist.Add(ja);
            var plan = doc.Get(JA.PLANJAHRESABSCHLUESSE);
            var p = plan.CreateJahresabschluss(); p["umsatz"] = 1100; p["materialaufwand"] = 650; p.enddate = new DateTime(2026, 12, 31); plan.Add(p);
            return doc;
        }

        static Evdavik.Sim.SimSetup Setup(IDocument doc) =>
            new UWertFrame().CreateSetup(doc, new Evdavik.Framework.Simulation.SimSettings(100, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.95 })));

        [Fact]
        public void FrameSimulatesThePlanYearsAndTheGrowthYearsToTheTerminalValue()
        {
            var doc = Dokument();
            var setup = Setup(doc);
            // one alternative: 1 plan year + phase 1 (5 years) + max(duration 1, phase 1) growth years
            Assert.Equal(1, setup.MaxAlternatives);
            Assert.Equal(11, setup.MaxPeriods);
            Assert.True(setup.Component.Contains("UW") && setup.Component.Contains("Endwert") && setup.Component.Contains("Normalizer"));
            Assert.False(setup.Component.Contains("Kredite"));
            // "Nur Planjahre simulieren": the plan years only
            UWertFrame.NPS = true;
            try { Assert.Equal(1, Setup(doc).MaxPeriods); }
            finally { UWertFrame.NPS = false; }
        }

        [Fact]
        public void ConstantDiscountCompoundsOverTheYears()
        {
            var d = new DiskontConstant(1.1);
            d.StepTo(0);
            Assert.Equal(100, d.Diskont(110), 9);
            d.StepTo(1);
            Assert.Equal(100, d.Diskont(121), 9);
            // a jump computes the factor directly: year 3 is 1.1^4
            d.StepTo(3);
            Assert.Equal(Math.Pow(1.1, 4), d.CurrentDiskontFaktor(1), 9);
            Assert.Equal(0.1, d.EinzelDiskontFaktor(1, 3), 9);
        }

        [Fact]
        public void NegativePaymentsAreDiscountedWithTheCorrectedRate()
        {
            // 8 % for positive payments; negative ones at 1 + 2 * 5 % - 8 % = 1.02
            var d = new DiskontConstant1Neg(0.08, 0.05);
            d.StepTo(0);
            d.StepTo(1);
            Assert.Equal(100, d.Diskont(108 * 1.08), 9);
            Assert.Equal(-100, d.Diskont(-102 * 1.02), 9);
            Assert.Equal(0.02, d.EinzelDiskontFaktor(-1, 1), 9);
            // going back starts again at year 0
            d.StepTo(0);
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
            Assert.Equal(-3, Risikomass.CreateRisikomass(RisikomassTyp.cvar).Normal(0.05, 3, 0), 9);
            var sd = Risikomass.CreateRisikomass(RisikomassTyp.stdabw);
            Assert.False(sd.MitNiveau());
            Assert.Equal(7, sd.Normal(0.05, 3, 7), 9);
        }
    }
}
