using System;
using System.Linq;
using Evdavik;
using Evdavik.Services;

namespace norlebex.Risiken
{
    /// <summary>Expected yearly loss (EW) and high-loss value (HSW, the loss at the HSW level) of one risk.</summary>
    public struct EWHSW
    {
        public double EW;
        public double HSW;
        public EWHSW(double ew, double hsw) { EW = ew; HSW = hsw; }
    }

    /// <summary>
    /// Monte Carlo simulation of a single risk: every simulated year each loss scenario occurs
    /// with its probability (haeufigkeit) and then draws its loss amount from its distribution;
    /// the year's loss is the sum. Fixed seed, so a risk always gives the same figures.
    /// </summary>
    public class MikroSimulation
    {
        /// <summary>Switches the estimate of the high-loss value from exact scenarios off (rating).</summary>
        public static bool DisableHSWSchaetzung { get; set; }

        public MikroSimulation(Central central)
        {
            Console = central.Console();
            HSWNiveau = teldarel.data.RisikoOptions.Current.hswniveau;
        }

        public IConsole Console { get; set; }
        public double HSWNiveau { get; set; }
        public int Loops { get; set; } = 20000;
        public int Seed { get; set; } = 4711;

        /// <summary>The simulated yearly losses, one per loop.</summary>
        public double[] Simulate(teldarel.data.Risiko risk)
        {
            var scenarios = (risk?.schaeden ?? new System.Collections.Generic.List<teldarel.data.Schaden>()).Where(s => s.HatSchaden)
                .Select(s => (p: s.Wahrscheinlichkeit, fix: s.Damage.IsFix, value: s.Damage.IsFix ? s.Damage.FixedValue : 0.0, d: s.Damage.IsFix ? null : s.Damage.CreateDistribution()))
                .ToArray();
            var rnd = new Random(Seed);
            var losses = new double[Loops];
            for (int i = 0; i < Loops; i++)
            {
                double loss = 0;
                foreach (var s in scenarios)
                    if (rnd.NextDouble() < s.p)
                        loss += s.fix ? s.value : s.d.Draw(rnd.NextDouble());
                losses[i] = loss;
            }
            return losses;
        }

        /// <summary>Mean, standard deviation and the HSW-level quantile of the risk's yearly loss.</summary>
        public Evdavik.Sim.Result RiskSimulation(teldarel.data.Risiko risk)
        {
            var losses = Simulate(risk);
            Array.Sort(losses);
            double mean = losses.Average();
            double std = Math.Sqrt(losses.Sum(x => (x - mean) * (x - mean)) / Math.Max(1, losses.Length - 1));
            var result = new Evdavik.Sim.Result { regularsamples = losses.Length };
            result.SetMittelwertStdAbw(mean, std);
            int q = Math.Min(losses.Length - 1, (int)Math.Round(HSWNiveau * losses.Length));
            double tail = losses.Skip(q).DefaultIfEmpty(losses[q]).Average();
            result.AddQuantil(HSWNiveau, losses[q], tail, null);
            return result;
        }

        public EWHSW EW_HSW(teldarel.data.Risiko risk, Evdavik.Sim.Result result) => new EWHSW(result.mw, result.Quantilwert(HSWNiveau));

        public EWHSW EW_HSW_Simulated(teldarel.data.Risiko risk) => EW_HSW(risk, RiskSimulation(risk));

        /// <summary>EW and HSW of the risk at HSWNiveau.</summary>
        public EWHSW EW_HSW(teldarel.data.Risiko risk) => EW_HSW_Simulated(risk);
    }
}
