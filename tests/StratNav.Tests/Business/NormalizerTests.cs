/*
 * Runs a one-period simulation whose only component installs a year-end normalizer, and checks the
 * mean of cash, bank debt and interest after it has run. Simulate fills a fresh plan, wires it
 * into a SimSetup and returns the findings. Model asks for the mean of the three plan values, and
 * NormComponent places the normalizer, an optional lock effect and the results on the period. The
 * last test drives ZielwertSuche.FindFallend on a linear function, with no simulation involved.
 */
using System.Text;
using Evdavik.Aggr;
using Evdavik.Properties;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>The year-end normalizer (Jahresabschlussausgleich) of the simulation frames and the goal seek of 084 WACCData.</summary>
    public class NormalizerTests
    {
        /// <summary>
        /// Requests a Mittelwert result for exactly the three names the assertions read through
        /// f.Result[name].mw.
        /// </summary>
        class Model : SimulationFrame
        {
            public override bool CreateResults(Evdavik.Sim.SimulationContext context, Evdavik.Sim.AlternativePeriod ini)
            {
                foreach (var p in new[] { "liquideMittel", "verbindlichkeitenBanken", "zinsaufwendungen" })
                    ini.ResultInitializer.AddResult(new Evdavik.Sim.ResultRequest(p, ini) { Field = { Results = Evdavik.DropZone.ResultType.Mittelwert } });
                return true;
            }
        }

        /// <summary>
        /// CreateComponent hands the setup to ZinsaufwandMitSchwankung.OnCreateComponent.
        /// CreateEffects then gives the period its normalizer, the optional lock and the uncompiled
        /// results.
        /// </summary>
        class NormComponent : Evdavik.Sim.SimComponent
        {
            /// <summary>
            /// Set from Simulate's lockAtNormalizerRank argument, so only the lock test adds the
            /// extra effect.
            /// </summary>
            public bool LockAtNormalizerRank;
            public override void CreateComponent(Evdavik.Sim.SimSetup setup) => ZinsaufwandMitSchwankung.OnCreateComponent(setup);
            public override void CreateEffects(Evdavik.Sim.SimSetup setup, Evdavik.Sim.AlternativePeriod ini)
            {
                // The normalizer is assigned to ini.Normalizer rather than added through
                // AddEffect. The lock test's comment places it as the period's first effect.
                ini.Normalizer = new Normalizer
                {
                    ComputeZinsaufwand = new ZinsaufwandMitTilgung(new[] { 0.05 }, null, 100),
                    NegativeBankverbindlichkeiten = new GeneralNegativeBankverbindlichkeiten(new NegativeBVJARelation())
                };
                // Rank 700 is the rank the lock test's name ties to the normalizer.
                if (LockAtNormalizerRank) ini.AddEffect(new Evdavik.Sim.LockEffect { Rank = 700 });
                ini.AddResult(new Evdavik.Sim.AllResultsUncompiled(ini.Competence));
            }
        }

        /// <summary>
        /// Builds the plan template, then sets the setup's template, previous periods, alternative
        /// and component, then creates the components. Only after that are Start and run called.
        /// The same plan object serves as the previous period and as the alternative's single
        /// period.
        /// </summary>
        static Evdavik.Sim.Findings Simulate(double liquideMittel, double bankverbindlichkeiten, bool lockAtNormalizerRank = false)
        {
            var t = new PropertyTemplate<PropertyProvider>("Plan");
            t.AddValues(new PropertyValueTemplate[] { new PropertyDataTemplate<double>("liquideMittel"), new PropertyDataTemplate<double>("verbindlichkeitenBanken"), new PropertyDataTemplate<double>("zinsaufwendungen") });
            t.Initialize();
            var plan = t.CreateProvider(true);
            plan["liquideMittel"] = liquideMittel;
            plan["verbindlichkeitenBanken"] = bankverbindlichkeiten;
            var setup = new Evdavik.Sim.SimSetup(10, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.95 }), new Model());
            setup.SetTemplate(t, t);
            setup.PrevPeriods = new[] { plan };
            setup.AddAlternative(1, new[] { plan });
            setup.AddComponent(new NormComponent { name = "Normalizer", LockAtNormalizerRank = lockAtNormalizerRank });
            setup.CreateComponents();
            // Problems is given before Start so that the run has a collection to report into.
            var sim = new SimBase2(setup) { Problems = new Evdavik.DropZone.Problems() };
            sim.Start();
            sim.run();
            return sim.Ergebnisse;
        }

        [Fact]
        public void CashAboveTheLimitRepaysBankDebtBeforeInterestIsCharged()
        {
            // 300 cash, limit 100: 200 repay the 1000 bank debt; 5 % interest on the remaining 800.
            var f = Simulate(300, 1000);
            // Only 100 of the 300 cash is expected to stay. The other 200 go to the bank debt.
            Assert.Equal(100, f.Result["liquideMittel"].mw, 6);
            Assert.Equal(800, f.Result["verbindlichkeitenBanken"].mw, 6);
            // 40 is 5 % of 800, not of 1000 (which would be 50). The test therefore also fixes the
            // order: repayment comes before the interest charge.
            Assert.Equal(40, f.Result["zinsaufwendungen"].mw, 6);
        }

        [Fact]
        public void ALockEffectOfTheNormalizersRankFollowsIt()
        {
            // the normalizer is the period's first effect, then a lock effect of its rank 700
            var f = Simulate(300, 1000, true);
            // With the lock added, the repaid debt is still expected at 800.
            Assert.Equal(800, f.Result["verbindlichkeitenBanken"].mw, 6);
        }

        [Fact]
        public void NegativeBankDebtBecomesCash()
        {
            // 50 cash and a debt of -200 are expected to become 250 cash and no debt. With nothing
            // owed, no interest is charged.
            var f = Simulate(50, -200);
            Assert.Equal(250, f.Result["liquideMittel"].mw, 6);
            Assert.Equal(0, f.Result["verbindlichkeitenBanken"].mw, 6);
            Assert.Equal(0, f.Result["zinsaufwendungen"].mw, 6);
        }

        /// <summary>
        /// One object serves as both the variable and the computation. Its target 10 - 2x falls as
        /// x rises.
        /// </summary>
        class Linear : ZielwertSuche.IVariable, ZielwertSuche.ICompute
        {
            public double Variable { get; set; }
            public double ComputeTarget(ZielwertSuche.IVariable v) => 10 - 2 * v.Variable;
        }

        [Fact]
        public void GoalSeekFindsTheValueOfAFallingFunction()
        {
            var l = new Linear();
            var log = new StringBuilder();
            // Solving 10 - 2x = 3 gives x = 3.5.
            double x = ZielwertSuche.FindFallend(0, 100, 10, l, l, 3, log);
            Assert.Equal(3.5, x, 6);
            // The search leaves the found value in the variable as well as returning it.
            Assert.Equal(3.5, l.Variable, 6);
            // Passing a StringBuilder is expected to make the search write to it.
            Assert.True(log.Length > 0);
            // a target above the start value: the start is returned
            Assert.Equal(0, ZielwertSuche.FindFallend(0, 100, 10, l, l, 20, null), 6);
        }
    }
}
