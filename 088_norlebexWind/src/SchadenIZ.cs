/*
 * Simulates the yearly costs of a wind park by Monte Carlo and reports the simulated interest
 * rates. SCKosten turns a list of cost scenarios into triangular draws; SchClusterKosten and
 * SchClusterCapacity write those draws, cluster by cluster, into buffers that the two buffer
 * providers create for each period's sample. The CostsPerPayment subclasses read these buffers,
 * the wind value and the previous period's saved sample; CostsPerRF applies a price factor and
 * AllCostsPerSzenario adds everything up, so the buffers must be filled before any Compute runs.
 * Alongside sit a multi-stream random generator, sum and product distributions, an allocator that
 * picks one of several allocators per scenario, and the report classes for the rate results.
 */
using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Linq;

using Evdavik;
using Evdavik.Destiny;
using Evdavik.Sim;

using norlebex.IZ;

using Evdavik.Destiny.xml;
using Evdavik.Properties;
using Evdavik.Infrastructure.Attributes;
using Evdavik.BaseData;
using Evdavik.Render;
using Evdavik.Aggr.Charts;
using Evdavik.Elements.Chart;

using Evdavik.Aggr;

using Evdavik.Framework.Swarm;
namespace norlebex.Wind
{
    /// <summary>
    /// Draws the costs of several optional scenarios: each scenario occurs with its own probability
    /// and, when it does, adds a fixed and a variable amount, each drawn from a triangular
    /// distribution (min, plan, max) by its inverse CDF on integer random numbers.
    /// </summary>
    public class SCKosten
    {
        /// <summary>
        /// All per-cost arrays are laid out in pairs: index 2i holds the fixed costs of scenario i,
        /// already scaled by the number of devices, and index 2i+1 holds its variable costs, which
        /// are not scaled.
        /// </summary>
        protected readonly double[] m_min;
        protected readonly double[] m_plan;
        protected readonly double[] m_max;
        /// <summary>
        /// Switch point between the two branches of the inverse CDF: the share of probability mass
        /// below the plan value, times int.MaxValue.
        /// </summary>
        protected readonly int[] i_middle;
        /// <summary>
        /// Occurrence threshold per scenario: a random integer below it means the scenario happens.
        /// </summary>
        protected readonly int[] i_eintritt;
        /// <summary>
        /// Factors set up so that sqrt(r * factor) is the distance from min (lower branch) or from
        /// max (upper branch), with r the raw random integer.
        /// </summary>
        protected readonly double[] i_planminwidth;
        protected readonly double[] i_planmaxwidth;

        /// <summary>
        /// Generator from the central randomizer; DrawSample locks on it for a whole sample.
        /// </summary>
        protected readonly Generator m_zufall;
        /// <summary>
        /// Start values of the fixed and variable totals in DrawSample.
        /// </summary>
        protected readonly double m_SumStart1;
        protected readonly double m_SumStart2;

        /// <summary>
        /// Klassenkonstruktor
        /// </summary>
        /// <param name="kosten">Kosten</param>
        /// <param name="NumberOfDevices">Anzahl der WEA</param>
        public SCKosten(Kosten[] kosten, int NumberOfDevices)
        {
            // With null costs every array and the generator stay null, and DrawSample checks m_min
            // and returns zeros.
            if (kosten == null)
                return;
            m_zufall = Central.Instance.Get(Randomizer.Key).GetDefaultGenerator();

            i_eintritt = new int[kosten.Length];
            i_middle = new int[kosten.Length * 2];
            i_planmaxwidth = new double[kosten.Length * 2];
            i_planminwidth = new double[kosten.Length * 2];
            m_min = new double[kosten.Length * 2];
            m_max = new double[kosten.Length * 2];
            m_plan = new double[kosten.Length * 2];

            for (int i = 0; i < kosten.Length; i++)
            {
                // Eintrittswahrscheinlichkeit
                i_eintritt[i] = (int) (kosten[i].wkt * (double) int.MaxValue);
                int j = 2 * i;

                // Fixkosten
                m_min[j] = kosten[i].fixmin * NumberOfDevices;
                // Only the fixed costs are multiplied by NumberOfDevices.
                m_plan[j] = kosten[i].fix * NumberOfDevices;
                m_max[j] = kosten[i].fixmax * NumberOfDevices;
                double fBreite = m_max[j] - m_min[j];
                // Example: min 10, plan 20, max 40 give width 30, d2 = 1/3, d3 = 10*30 = 300 and
                // d4 = -20*30 = -600.
                double d2 = (m_plan[j] - m_min[j]) / fBreite;
                double d3 = (m_plan[j] - m_min[j]) * fBreite;
                double d4 = (m_plan[j] - m_max[j]) * fBreite;
                // With d2 = 1/3, i_middle is about 715827882, so about a third of the draws take
                // the lower branch.
                i_middle[j] = (int) (d2 * (double) int.MaxValue);
                i_planminwidth[j] = d3 * 1.0 / int.MaxValue;
                i_planmaxwidth[j] = d4 * 1.0 / int.MaxValue;
                j++;

                // variable Kosten
                m_min[j] = kosten[i].varmin;
                m_plan[j] = kosten[i].variable;
                m_max[j] = kosten[i].varmax;
                fBreite = m_max[j] - m_min[j];
                d2 = (m_plan[j] - m_min[j]) / fBreite;
                d3 = (m_plan[j] - m_min[j]) * fBreite;
                d4 = (m_plan[j] - m_max[j]) * fBreite;
                i_middle[j] = (int) (d2 * (double) int.MaxValue);
                i_planminwidth[j] = d3 * 1.0 / int.MaxValue;
                i_planmaxwidth[j] = d4 * 1.0 / int.MaxValue;
            }
        }

        /// <summary>
        /// Adds up fixed and variable costs over all scenarios that occur in this draw; scenarios
        /// that do not occur add nothing.
        /// </summary>
        public void DrawSample(out double sumfix, out double sumvar)
        {
            if (m_min == null)
            {
                sumfix = 0;
                sumvar = 0;
                return;
            }

            int r;
            int j;
            double fixk = m_SumStart1;
            double varK = m_SumStart2;

            // The lock keeps the sequence of Next() calls of one sample together when several
            // threads share the generator.
            lock (m_zufall)
            {
                // Each scenario uses one Next() for the occurrence test and two more when it
                // occurs, so the order of the scenarios fixes which random numbers each one gets.
                for (int i = 0; i < i_eintritt.Length; i++)
                {
                    // wähle Szenario
                    if (m_zufall.Next() < i_eintritt[i])
                    {
                        // Fixkosten
                        j = 2 * i;
                        r = m_zufall.Next();
                        // Worked example with 10/20/40: r = int.MaxValue/6 gives 10 + sqrt(300/6)
                        // ≈ 17.07; r = int.MaxValue/2 gives 40 - sqrt(600/2) ≈ 22.68, because (r -
                        // int.MaxValue) and d4 are both negative.
                        if(r <= i_middle[j])
                        {
                            // untere Hälfte
                            fixk += m_min[j] + Math.Sqrt(r * i_planminwidth[j]);
                        }
                        else
                        {
                            // obere Hälfte
                            fixk += m_max[j] - Math.Sqrt((r - int.MaxValue) * i_planmaxwidth[j]);
                        }

                        // variable Kosten
                        j++;
                        // The variable-cost draw is a fresh random number, independent of the
                        // fixed-cost draw.
                        r = m_zufall.Next();
                        if (r <= i_middle[j])
                        {
                            // untere Hälfte
                            varK += m_min[j] + Math.Sqrt(r * i_planminwidth[j]);
                        }
                        else
                        {
                            // obere Hälfte
                            varK += m_max[j] - Math.Sqrt((r - int.MaxValue) * i_planmaxwidth[j]);
                        }

                    }
                }
            }

            sumfix = fixk;
            sumvar = varK;
        }
    }
    // ---------------------------
    // Berechnung
    // ---------------------------

    abstract public class CostsPerPayment
    {
        /// <summary>
        /// Keys of the per-period sample under which the capacity buffer, the cost buffer and the
        /// wind value are stored.
        /// </summary>
        protected readonly Int<Dispenser> m_CapacityIndex;
        protected readonly Int<Dispenser> m_KostenIndex;
        protected readonly Int<Dispenser> m_WindIndex;
        /// <summary>
        /// Its length sets how many clusters each Compute sums, so the buffers must have at least
        /// that many entries.
        /// </summary>
        protected double[] m_ClusterShare;

        /// <summary>
        /// Costs of one payment kind for the period of rp.
        /// </summary>
        public abstract double Compute(RandomParameter rp);

        public CostsPerPayment(
            Int<Dispenser> WindIndex,
            Int<Dispenser> CapacityIndex,
            Int<Dispenser> KostenIndex,
            double[] ClusterShare)
        {
            m_WindIndex = WindIndex;
            m_CapacityIndex = CapacityIndex;
            m_KostenIndex = KostenIndex;

            m_ClusterShare = ClusterShare;
        }
    }

    /// <summary>
    /// Per cluster it blends planned and actual costs: ClusterShare weights the actual values and
    /// one minus it weights the planned ones, both using the actual wind.
    /// </summary>
    public class CostsPerPaymentDaily : CostsPerPayment
    {
        public CostsPerPaymentDaily(
            Int<Dispenser> WindIndex,
            Int<Dispenser> CapacityIndex,
            Int<Dispenser> KostenIndex,
            double[] ClusterShare)
            : base(WindIndex, CapacityIndex, KostenIndex, ClusterShare)
        {
        }

        public override double Compute(RandomParameter rp)
        {
            // The saved sample of the previous period supplies the plan values, so this needs
            // rp.Period of at least 1.
            ISample SavedSample = rp.PeriodicPolls[rp.Period - 1].RandomSample;

            // Planwerte nehme ich aus Planungsjahr
            SchClusterKosten.KostenBuffer PlanKosten = (SchClusterKosten.KostenBuffer)SavedSample[m_KostenIndex];
            var pFixPlan = PlanKosten.PerCluster;
            var pVarPlan = PlanKosten.variable;

            // aktuelle Werte hohlen
            SchClusterKosten.KostenBuffer ActualKosten = (SchClusterKosten.KostenBuffer) rp.RandomSample.RandomSample[m_KostenIndex];
            var pFixActual = ActualKosten.PerCluster;
            var pVarActual = ActualKosten.variable;
            // Capacity comes from the current sample for the actual part and from the saved sample
            // for the plan part.
            var pCapActual = ((SchadensverteilungCluster.ClusterBuffer)rp.RandomSample.RandomSample[m_CapacityIndex]).PerCluster;
            var pCapPlan = ((SchadensverteilungCluster.ClusterBuffer)SavedSample[m_CapacityIndex]).PerCluster;

            // aktueller Wind-Wert
            double ActualWind = rp.RandomSample[m_WindIndex];

            // Summe und Wind sind in MW-Einheiten
            double mysum = 0;
            for (int i = 0; i < m_ClusterShare.Length; i++)
            {
                // Example: share 0.25, plan fix 100, var 2, capacity 10, actual fix 120, var 3,
                // capacity 8, wind 5 gives 0.75*(100+100) + 0.25*(120+120) = 150 + 60 = 210.
                mysum += (1 - m_ClusterShare[i]) * (pFixPlan[i] + pVarPlan[i] * pCapPlan[i] * ActualWind)
                    + m_ClusterShare[i] * (pFixActual[i] + pVarActual[i] * pCapActual[i] * ActualWind);
            }
            return mysum;
        }
    }

    public class CostsPrepaid : CostsPerPayment
    {
        public CostsPrepaid(
            Int<Dispenser> WindIndex,
            Int<Dispenser> CapacityIndex,
            Int<Dispenser> KostenIndex,
            double[] ClusterShare)
            : base(WindIndex, CapacityIndex, KostenIndex, ClusterShare)
        {
        }

        public override double Compute(RandomParameter rp)
        {
            // Only the actual fixed amount of each cluster counts; variable costs, wind and
            // capacity play no part here.
            double[] pFixActual = ((SchClusterKosten.KostenBuffer)rp.RandomSample.RandomSample[m_KostenIndex]).PerCluster;

            double mysum = 0;
            // The cluster shares only set the count of clusters here; they do not weight the sum.
            for (int i=0;i<m_ClusterShare.Length;i++)
                mysum += pFixActual[i];

            return mysum;
        }
    }

    public class CostsPostpaid : CostsPerPayment
    {
        public CostsPostpaid(
            Int<Dispenser> WindIndex,
            Int<Dispenser> CapacityIndex,
            Int<Dispenser> KostenIndex,
            double[] ClusterShare)
            : base(WindIndex, CapacityIndex, KostenIndex, ClusterShare)
        {
        }

        public override double Compute(RandomParameter rp)
        {
            // Every cost figure comes from the previous period's poll; only the wind is blended.
            IPoll p = rp.PeriodicPolls[rp.Period - 1];

            // Planwerte nehme ich aus Planungsjahr
            SchClusterKosten.KostenBuffer PlanKosten = (SchClusterKosten.KostenBuffer)p.RandomSample[m_KostenIndex];
            double[] pFixPlan = PlanKosten.PerCluster;
            double[] pVarPlan = PlanKosten.variable;
            double[] pCapPlan = ((SchadensverteilungCluster.ClusterBuffer)p.RandomSample[m_CapacityIndex]).PerCluster;

            // aktuelle Werte hohlen
            double PlanWind = p[m_WindIndex];
            // Actual wind from the current sample, plan wind from the previous period's poll.
            double ActualWind = rp.RandomSample[m_WindIndex];

            // Summe und Wind sind in MW-Einheiten
            double mysum = 0;
            for (int i = 0; i < m_ClusterShare.Length; i++)
            {
                // Example: fix 100, capacity 10, var 2, share 0.25, actual wind 4, plan wind 8
                // gives wind 0.75*4 + 0.25*8 = 5 and costs 100 + 10*2*5 = 200.
                mysum += pFixPlan[i] + pCapPlan[i] * pVarPlan[i] * ((1 - m_ClusterShare[i]) * ActualWind + m_ClusterShare[i] * PlanWind);
            }
            return mysum;
        }
    }

    // -----------------
    // Pro Prüffeld
    // -----------------
    public class CostsPerRF
    {
        /// <summary>
        /// Key of the price risk factor; an invalid key means no price factor is applied.
        /// </summary>
        private readonly Int<Dispenser> m_rfIndex;
        /// <summary>
        /// Relative year of the price factor: a negative value reads it from the previous period.
        /// </summary>
        private readonly int m_rfRelYear;
        /// <summary>
        /// Payment kinds whose costs are added up before the price factor is applied.
        /// </summary>
        private readonly CostsPerPayment[] m_perPayment;

        public CostsPerRF(Int<Dispenser> rfIndex, int rfRelYear, CostsPerPayment[] perPayment)
        {
            m_rfIndex = rfIndex;
            m_rfRelYear = rfRelYear;
            m_perPayment = perPayment;
        }

        /// <summary>
        /// Costs of the year: the sum over the payment kinds, times the price risk factor of this
        /// year (rfRelYear 0) or of the year before (-1); without a price factor the sum itself.
        /// </summary>
        public double Compute(RandomParameter rp)
        {
            double summe = 0;
            for (int i = 0; i < m_perPayment.Length; i++)
                summe += m_perPayment[i].Compute(rp);
            if (!m_rfIndex.IsValid)
                return summe;
            // In period 0 there is no previous poll, so a negative relative year falls back to the
            // current sample's factor.
            double preis = (m_rfRelYear < 0 && rp.Period > 0) ? rp.PeriodicPolls[rp.Period - 1][m_rfIndex] : rp.RandomSample[m_rfIndex];
            return summe * preis;
        }

        public override string ToString()
        {
            return string.Format("RF-Index={0}, RF-Year={1}", m_rfIndex, m_rfRelYear);
        }
    }

    // --------------------------
    // für die ganze Simulation
    // --------------------------
    public class AllCostsPerSzenario
    {
        /// <summary>
        /// One entry per price risk factor; the results are simply added.
        /// </summary>
        private readonly CostsPerRF[] m_perRF;
        /// <summary>
        /// Only shown by ToString; it does not enter Compute.
        /// </summary>
        private int m_year;

        public AllCostsPerSzenario(int year, CostsPerRF[] perRF)
        {
            m_perRF = perRF;
            m_year = year;
        }

        public double Compute(RandomParameter rp)
        {
            double Summe = 0;
            for (int i = 0; i < m_perRF.Length; i++)
            {
                Summe += m_perRF[i].Compute(rp);
            }

            return Summe;
        }

        public override string ToString()
        {
            // Prints the year and, in parentheses, each entry's index and relative year.
            return string.Format("Year={0}, RF={1}", m_year, string.Join(", ", m_perRF.Select(x => string.Format("({0})", x.ToString()))));
        }
    }

    /// <summary>
    /// Subtractive random generator that runs one independent stream per seed; all streams share
    /// the position counters and always step together.
    /// </summary>
    [Serializable]
    public class MultiRandom
    {
        #region 1.4 Gut 20130530
        private const int MBIG = 2147483647;
        private const int MSEED = 161803398;
        private const int MZ = 0;
        /// <summary>
        /// Read and write positions in the 55-entry table, 21 apart; all streams share them.
        /// </summary>
        private int inext;
        private int inextp;
        /// <summary>
        /// One table of 56 ints per seed; entries 1 to 55 hold the state and entry 0 is never read
        /// after setup.
        /// </summary>
        private int[][] SeedArray;

        /// <summary>
        /// A single stream seeded from Environment.TickCount, so two instances made within the same
        /// tick give the same numbers.
        /// </summary>
        public MultiRandom()
            : this(new[] { Environment.TickCount })
        { }

        public MultiRandom(int[] Seed)
        {
            SeedArray = new int[Seed.Length][];
            for (int i = 0; i < Seed.Length; i++)
            {
                SeedArray[i] = new int[56];
            }

            int ii, mj, mk;
            for (int s = 0; s < Seed.Length; s++)
            {

                // Math.Abs throws OverflowException for int.MinValue, so that seed cannot be used;
                // equal seeds give identical streams.
                mj = MSEED - Math.Abs(Seed[s]);
                SeedArray[s][55] = mj;
                mk = 1;
                for (int i = 1; i < 55; i++)
                {
                    // Stepping by 21 modulo 55 spreads the start values over the table instead of
                    // filling it in order.
                    ii = (21 * i) % 55;
                    SeedArray[s][ii] = mk;
                    mk = mj - mk;
                    if (mk < 0) mk += MBIG;
                    mj = SeedArray[s][ii];
                }
                // Four mixing passes over the whole table, each subtracting the entry 31 places
                // further on, wrapping around.
                for (int k = 1; k < 5; k++)
                {
                    for (int i = 1; i < 56; i++)
                    {
                        SeedArray[s][i] -= SeedArray[s][1 + (i + 30) % 55];
                        if (SeedArray[s][i] < 0) SeedArray[s][i] += MBIG;
                    }
                }
            }

            // The distance of 21 between the two positions is the lag of the generator.
            inext = 0;
            inextp = 21;
        }

        /// <summary>
        /// Advances every stream by one step and writes stream s's value into returnValues[s]; the
        /// array needs one slot per seed.
        /// </summary>
        public void InternalSample(int[] returnValues)
        {
            int imm;
            // Works on local copies of the positions and stores them back only after all streams
            // have stepped.
            int ilocnext = inext, ilocnextp = inextp;
            if (++ilocnext >= 56) ilocnext = 1;
            if (++ilocnextp >= 56) ilocnextp = 1;

            for (int s = 0; s < SeedArray.GetLength(0); s++)
            {
                int[] ilocSeedArray = SeedArray[s];
                // The new value is the difference of the two table entries, brought back into
                // range by adding MBIG; it also overwrites the older entry.
                imm = ilocSeedArray[ilocnext] - ilocSeedArray[ilocnextp];
                if (imm < 0) imm += MBIG;

                ilocSeedArray[ilocnext] = imm;
                returnValues[s] = imm;
            }

            inext = ilocnext;
            inextp = ilocnextp;
        }

        /// <summary>
        /// Advances every stream nCount times; returnValues needs nCount times the number of seeds
        /// slots.
        /// </summary>
        public void InternalSample(int[] returnValues, int nCount)
        {
            int imm;
            int ilocnext = inext, ilocnextp = inextp;

            for (int c = 0; c < nCount; c++)
            {
                if (++ilocnext >= 56) ilocnext = 1;
                if (++ilocnextp >= 56) ilocnextp = 1;

                for (int s = 0; s < SeedArray.GetLength(0); s++)
                {
                    int[] ilocSeedArray = SeedArray[s];
                    imm = ilocSeedArray[ilocnext] - ilocSeedArray[ilocnextp];
                    if (imm < 0) imm += MBIG;

                    ilocSeedArray[ilocnext] = imm;
                    // Row-major layout: with 3 streams, step c = 2 of stream s = 1 lands at index
                    // 2*3 + 1 = 7.
                    returnValues[c * SeedArray.GetLength(0) + s] = imm;
                }
            }

            inext = ilocnext;
            inextp = ilocnextp;
        }
        #endregion
    }

    /// <summary>
    /// Table of the simulated park rates, filled from the document given to SetData or SetDocument.
    /// </summary>
    public class ReportZinsen : TableRenderInfo, IRenderDocument
    {
        private RDoc unt;
        public ReportZinsen()
        { }

        public void SetData(RDoc unt)
        {
            this.unt = unt;
        }

        /// <summary>
        /// Wraps the document in an RDoc, which then serves as the source of the findings.
        /// </summary>
        void IRenderDocument.SetDocument(IDocument doc)
        {
            SetData(new RDoc(doc));
        }

        /// <summary>
        /// The simulated rates of the park: mean and the quantiles at the run's levels (SimOptions.Niveaus) of the internal
        /// rate, the present value and the Baldwin rate, then the probabilities of the conditions IZ1/IZ2 (IZEffect; empty without a simulation).
        /// </summary>
        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new Evdavik.Elements.Table.TableDef();
            var row = table.AddRow(new Evdavik.Elements.Table.TableRow());
            row.isheader = true;
            var niveaus = SimOptions.CurrentInstance.Niveaus;
            // Header row: an empty corner cell, the mean, then one quantile column per level, such
            // as "5%-Quantil" for 0.05.
            foreach (var h in new[] { "", "Erwartungswert" }.Concat(niveaus.Select(n => string.Format("{0:0.#%}-Quantil", n)))) row.AddCell(h, false);
            Findings f = unt?.Get(SimResult.Findings);
            // Without a document or findings the table still renders, with its header row only.
            if (f == null) { table.Render(r.g); return; }
            foreach (var name in new[] { "InternerZins", "Barwert", "BaldwinZins" })
            {
                Result res = f.Result[new ResultName(name, 0, 0)];
                // Rates that were not simulated get no row.
                if (res == null) continue;
                // Each rate uses the number format that RenderVerteilung chooses for its name.
                string fmt = "{0:" + Evdavik.Aggr.Charts.RenderVerteilung.NumberFormat(name) + "}";
                row = table.AddRow(new Evdavik.Elements.Table.TableRow());
                row.AddCell(CulturePositionLabel.GetLabel(name), false);
                // One cell for the mean, then one per level from the result's quantile function,
                // in the same order as the header.
                foreach (var v in new[] { res.mw }.Concat(niveaus.Select(res.Quantilwert))) row.AddCell(string.Format(fmt, v), false);
            }
            foreach (var name in new[] { "IZ1", "IZ2" })
            {
                var l = f.Likeliness[new ResultName(name, 0, 0)];
                // Conditions without a probability are skipped; the others show it as a
                // percentage.
                if (l == null) continue;
                row = table.AddRow(new Evdavik.Elements.Table.TableRow());
                row.AddCell(CulturePositionLabel.GetLabel(name), false);
                row.AddCell(string.Format("{0:0.#%}", l.Probability), false);
            }
            table.Render(r.g);
        }
    }

    /// <summary>
    /// Report that combines the rate table with distribution charts of the internal rate and the
    /// Baldwin rate.
    /// </summary>
    [Report("ZinsErgebnisWind", "ZinsergebnisWind")]
    public class ZinsCockpit : Paragraph, IPreRender, IRenderDocument
    {
        public ZinsCockpit()
        {
            // The order of the children matters: SetData reads the charts as statements 1 and 2,
            // after the table at 0.
            Add(new ReportZinsen());

            var itemZI = new Evdavik.Aggr.Charts.RenderVerteilung
            {
                verteilung = new Evdavik.Sim.ResultName("InternerZins", 0, 0),
                title = "Interner Zins"
            };
            Add(itemZI);

            var itemBW = new Evdavik.Aggr.Charts.RenderVerteilung
            {
                verteilung = new Evdavik.Sim.ResultName("BaldwinZins", 0, 0),
                title = "Baldwin-Zins"
            };
            Add(itemBW);
        }

        /// <summary>
        /// Passes the document to every child first, then adds reference lines to the two charts of
        /// ri.
        /// </summary>
        public override void SetData(Paragraph ri)
        {
            ((IRenderDocument)this).SetDocument(Document);
            Findings f = Document.Get(SimResult.Findings);

            if (f == null)
                return; // wenn keine Simulation gefahren wurde

            var jas = (teldarel.data.Jahresabschluesse)Document.Get(teldarel.data.JA.PLANJAHRESABSCHLUESSE);
            // The first plan annual statement supplies the plan value of each rate, looked up by
            // the result's name.
            var ja = jas[0];
            var w = (teldarel.common.currency)this.Document.Get(Allg.CURRENCY);
            var sprache = Central.Instance.Get(Sole.Translator);

            // Statements 1 and 2 of ri must be RenderVerteilung charts, or the cast throws.
            for (int i = 1; i <= 2; i++)
            {
                var rcd = (Evdavik.Aggr.Charts.RenderVerteilung)ri.Statements()[i];
                Result res = f.Result[rcd.verteilung];
                if (res != null && res.Histogram != null)
                {
                    var str = new System.Collections.Generic.List<BarChartLine>();

                    // Level named "cockpit" among the requested levels; its quantile marks the
                    // at-risk line.
                    double niv1 = Central.Instance.Get(Evdavik.Framework.Simulation.Sole.NiveausRequested)["cockpit"];
                    // The label shows the quantile with its sign reversed, while the line itself
                    // sits at the unchanged quantile.
                    str.Add(new BarChartLine(
                        string.Format(sprache["GrafikRAC"] + " {1:0.#%}={0:#,##0.#}"
                        , -res.Quantilwert(niv1)
                        , niv1), (float)res.Quantilwert(niv1)));

                    var fstr = Evdavik.Aggr.Charts.RenderVerteilung.NumberFormat(rcd.verteilung.Name);
                    str.Add(new BarChartLine(string.Format(sprache["GrafikEW"] + "={0:" + fstr + "}"
                        , res.mw), (float)res.mw) { Color = System.Drawing.Pens.Yellow });
                    // A red zero line is added only when the mean is not zero, so it never lies on
                    // top of the mean line.
                    if (res.mw != 0)
                        str.Add(new BarChartLine("0", 0f) { Color = System.Drawing.Pens.Red });

                    // Green line at the plan value, with the same number format as the mean.
                    str.Add(new BarChartLine(string.Format(sprache["VC.Planwert"] + "={0:" + fstr + "}", ja[rcd.verteilung.Name])
                        , (float)ja[rcd.verteilung.Name]) { Color = System.Drawing.Pens.Green });

                    rcd.title = CulturePositionLabel.GetLabel(rcd.verteilung.Name);
                    rcd.SetData(res, w, new BarChartLines(str));
                }
            }
        }

        /// <summary>
        /// Nothing to do before rendering; all data is set in SetData.
        /// </summary>
        void IPreRender.PreRender(Paragraph r, RenderLayoutArgs rla)
        {
        }

        /// <summary>
        /// Passes the document on to each child that takes one; the others are left alone.
        /// </summary>
        void IRenderDocument.SetDocument(IDocument doc)
        {
            foreach (var item in Statements())
            {
                if (item is IRenderDocument)
                    (item as IRenderDocument).SetDocument(doc);
            }
        }
    }

    /// <summary>
    /// Verteilung evtl. unterschiedlicher Szenarien
    /// </summary>
    public class SampleSzenarioSelection : IAllocator, IDumpable
    {
        /// <summary>
        /// Candidate allocators, one per scenario number.
        /// </summary>
        protected IAllocator[] m_types;

        /// <summary>
        /// Key of the sample value that holds the scenario number.
        /// </summary>
        protected Int<Dispenser> m_SzenarioIndex;
        private Int<Dispenser> m_Index;

        /// <summary>
        /// Needs at least two candidates, since a single one leaves nothing to choose.
        /// </summary>
        public SampleSzenarioSelection(
            Int<Dispenser> SzenarioIndex,
            IAllocator[] types)
        {
            if (types == null)
                throw new ArgumentNullException("SampleSzenarioSelection.types == null");
            if (types.Length < 2)
                throw new ArgumentException("SampleSzenarioSelection.types.Length < 2");

            m_types = types;
            m_SzenarioIndex = SzenarioIndex;
        }

        #region IAllocator members

        public Int<Dispenser> Index
        {
            get { return m_Index; }
            // Every candidate gets the same index, so whichever one is chosen writes to the same
            // place.
            set
            {
                m_Index = value;
                foreach (var item in m_types)
                {
                    item.Index = m_Index;
                }
            }
        }

        public virtual AllocationType AllocationType
        {
            get { return AllocationType.Sample; }
        }

        /// <summary>
        /// The scenario value must already be drawn into the sample; it is cast to int, which
        /// truncates, and must be between 0 and the count of candidates minus 1.
        /// </summary>
        public void DrawSample(IDispensation sample)
        {
            int szenario = (int)sample[m_SzenarioIndex];
            m_types[szenario].GetAllocationSkill(AllocationType.Sample, sample).allocation(sample);
        }

        /// <summary>
        /// Only sample allocation is offered; any type without the Sample flag throws
        /// InvalidOperationException.
        /// </summary>
        AllocationSkill IAllocator.GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            if ((type & AllocationType.Sample) != 0)
            {
                return new AllocationSkill(
                    AllocationType.Sample,
                    new AllocationFunction(DrawSample));
            }
            else
                throw new InvalidOperationException();
        }

        #endregion // IAllocator members

        #region IDumpable members

        public void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine(ToString());
        }

        /// <summary>
        /// Lists each candidate on its own tab-indented line under a heading with the count.
        /// </summary>
        public override string ToString()
        {
            var outstr = new List<string>();
            for (int i = 0; i < m_types.Length; i++)
            {
                outstr.Add(string.Format("\tSzenario{0}:={1}", i, m_types[i].ToString()));
            }
            return string.Format(
               "Szenario 1 aus {0}\n{1}"
               , m_types.Length
               , string.Join("\n", outstr.ToArray()));
        }

        #endregion // IDumpable members

    }

    /// <summary>
    /// Summe von 2 oder mehr Schadensverteilungen
    /// </summary>
    public class SchadensverteilungSumme : Schadensverteilung
    {
        /// <summary>
        /// Summands, each drawn independently on every call.
        /// </summary>
        protected Schadensverteilung[] m_types;

        public SchadensverteilungSumme(Schadensverteilung[] types)
        {
            m_types = types;
        }

        #region Schadensverteilung Members

        /// <summary>
        /// Adds one fresh draw of every summand; with no summands the result is 0.
        /// </summary>
        public override double Draw()
        {
            double SummeRV = 0;
            for (int i = 0; i < m_types.Length; i++)
            {
                SummeRV += m_types[i].Draw();
            }
            return SummeRV;
        }

        // the level of a sum or product of independent draws is not one level of its parts
        public override double Draw(double niveau) => Draw();

        /// <summary>
        /// Writes one sum draw into the sample under this distribution's index.
        /// </summary>
        public override void DrawSample(IDispensation sample)
        {
            sample[Index] = Draw();
        }

        public override void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine(this.ToString());
        }

        public override string ToString()
        {
            var outstr = new List<string>();
            for (int i = 0; i < m_types.Length; i++)
            {
                outstr.Add(string.Format("\tSummand{0}:={1}", i, m_types[i].ToString()));
            }
            return string.Format(
                "Summe {1} Verteilungen\n{0}"
                , string.Join("\n", outstr.ToArray())
                , m_types.Length);
        }

        /// <summary>
        /// Always reports itself as drawable, since the sum is only sampled.
        /// </summary>
        public override double DistributionPossibility()
        {
            return 1.0;
        }

        /// <summary>
        /// The sum has no closed form and is sampled, so at least 1000 draws are requested.
        /// </summary>
        public override int MinimumSample()
        {
            return 1000;
        }

        #endregion // Schadensverteilung Members
    }

    /// <summary>
    /// Produkt von 2 oder mehr Schadensverteilungen
    /// </summary>
    public class SchadensverteilungProdukt : Schadensverteilung
    {
        protected Schadensverteilung[] m_types;
        protected double m_StartValue;

        public SchadensverteilungProdukt(Schadensverteilung[] types)
            : this(types, 1)
        { }

        /// <summary>
        /// The start value multiplies the product; for example, start 2 with draws 3 and 0.5 gives
        /// 3.
        /// </summary>
        public SchadensverteilungProdukt(Schadensverteilung[] types, double StartValue)
        {
            m_types = types;
            m_StartValue = StartValue;
        }

        #region Schadensverteilung Members

        /// <summary>
        /// With no factors the result is the start value itself.
        /// </summary>
        public override double Draw()
        {
            double SummeRV = m_StartValue;

            for (int i = 0; i < m_types.Length; i++)
            {
                SummeRV *= m_types[i].Draw();
            }

            return SummeRV;
        }

        // the level of a sum or product of independent draws is not one level of its parts
        public override double Draw(double niveau) => Draw();

        public override void DrawSample(IDispensation sample)
        {
            sample[Index] = Draw();
        }

        public override void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine(this.ToString());
        }

        public override string ToString()
        {
            var outstr = new List<string>();
            for (int i = 0; i < m_types.Length; i++)
            {
                outstr.Add(string.Format("\tFaktor{0}:={1}", i, m_types[i].ToString()));
            }

            return string.Format(
               "Produkt {2} Verteilungen; Startwert={0}\n{1}"
               , m_StartValue
               , string.Join("\n", outstr.ToArray())
               , m_types.Length);
        }

        public override double DistributionPossibility()
        {
            return 1.0;
        }

        public override int MinimumSample()
        {
            return 1000;
        }

        #endregion // Schadensverteilung Members
    }

    /// <summary>
    /// Buffer für Parksimulation
    /// </summary>
    /// <remarks>Key muss pro Random-Parameter gesetzt sein</remarks>
    public class CapacityBufferProvider : ISampleBufferProvider
    {
        /// <summary>
        /// Size of every buffer created; it must cover the largest number of clusters drawn into
        /// it.
        /// </summary>
        protected int m_MaxCluster;

        public CapacityBufferProvider(int MaxCluster)
        {
            m_MaxCluster = MaxCluster;
        }
        #region ISampleBufferProvider

        /// <summary>
        /// Each random parameter gets its own buffer of cluster capacities per period and thread.
        /// </summary>
        public virtual ISampler CreateBuffer(ICompetence rp)
        {
            return new SchadensverteilungCluster.ClusterBuffer(m_MaxCluster, new Competence(rp.period, -1, rp.thread));

        }

        /// <summary>
        /// One buffer is kept per period, so a period's values stay readable later as the previous
        /// period's sample.
        /// </summary>
        public SamplerStyle StyleOfSampler
        {
            get { return SamplerStyle.OneSamplePerPeriod; }
        }
        #endregion // ISampleBufferProvider
    }

    /// <summary>
    /// Capacity and cost keys need their matching provider: the cost classes cast the buffer to
    /// KostenBuffer and would fail on a plain ClusterBuffer.
    /// </summary>
    public class CostBufferProvider : CapacityBufferProvider
    {
        public CostBufferProvider(int MaxCluster)
            : base(MaxCluster)
        { }

        public override ISampler CreateBuffer(ICompetence rp)
        {
            return new SchClusterKosten.KostenBuffer(m_MaxCluster, new Competence(rp.period, -1, rp.thread));
        }
    }

    /// <summary>
    /// Base of distributions that fill a per-cluster buffer in the sample instead of giving one
    /// number.
    /// </summary>
    public abstract class SchadensverteilungCluster : Schadensverteilung
    {
        public SchadensverteilungCluster() 
        {
        }

        public override void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine(this.ToString());
        }

        public override double DistributionPossibility()
        {
            // Durchschnittsabwicklung verwendet Monte-Carlo, so normal immer

            return 1;
        }

        public override int MinimumSample()
        {
            // Durchschnittsabwicklung verwendet Monte-Carlo, so normal >1000

            return 1000;
        }

        // cluster distributions draw per cluster into their buffer (DrawSample), not one number
        public override double Draw() => throw new NotSupportedException();
        public override double Draw(double niveau) => throw new NotSupportedException();

        /// <summary>
        /// Buffer of one value per cluster; Count is the number of clusters filled, not the size of
        /// the array.
        /// </summary>
        public class ClusterBuffer : ISampler
        {
            public int Count;
            public readonly double[] PerCluster;

            public ICompetence Competence
            {
                get;
                private set;
            }

            public SampleProperties properties { get; set; }

            public ClusterBuffer(int MaxCount, Competence competence)
            {
                PerCluster = new double[MaxCount];
                // A Count of -1 marks a buffer not yet filled in this period; Reset returns it to
                // that state.
                Count = -1;
                Competence = competence;
            }

            int ISampler.Length
            {
                get { return Count; }
            }

            void ISampler.Reset()
            {
                Count = -1;
            }

            public double this[int index]
            {
                get { return PerCluster[index]; }
                set { PerCluster[index] = value; }
            }
        }
    }

    /// <summary>
    /// Menge plus Verteilung für mehrere Cluster
    /// </summary>
    public class SchClusterCapacity : SchadensverteilungCluster
    {
        /// <summary>
        /// One distribution per cluster; its count becomes the buffer's Count.
        /// </summary>
        private IDistribution[] m_CapacityPerCluster;
        private int m_year;

        public SchClusterCapacity(IDistribution[] MengePerCluster, int year)
        {
            m_CapacityPerCluster = MengePerCluster;
            m_year = year;
        }

        /// <summary>
        /// Takes the buffer stored under Index in the current poll's sample and draws each
        /// cluster's value into it.
        /// </summary>
        public override void DrawSample(IDispensation rp)
        {
            var buf = (ClusterBuffer)rp.CurrentPoll.RandomSample[Index];

            // Count is set before the values are written; the buffer must hold at least this many
            // clusters.
            buf.Count = m_CapacityPerCluster.Length;

            for (int i = 0; i < m_CapacityPerCluster.Length; i++)
            {
                buf[i] = m_CapacityPerCluster[i].Draw();
            }
        }

        public override string ToString()
        {
            return string.Format("Produkt aller Wirkungsgrade\r\n;");
        }
    }

    /// <summary>
    /// Capacity-Screening pro Status
    /// </summary>
    public class SchClusterKosten : SchadensverteilungCluster
    {
        /// <summary>
        /// One cost generator per cluster; its count becomes the buffer's Count.
        /// </summary>
        private SCKosten[] m_KostenPerCluster;
        private int m_year;

        public SchClusterKosten(SCKosten[] KostenPerCluster, int year)
        {
            m_KostenPerCluster = KostenPerCluster;
            m_year = year;
        }

        /// <summary>
        /// For each cluster it draws fixed and variable costs together and stores them side by side
        /// in the buffer, where the CostsPerPayment classes read them.
        /// </summary>
        public override void DrawSample(IDispensation rp)
        {
            var buf = (KostenBuffer)rp.CurrentPoll.RandomSample[Index];

            buf.Count = m_KostenPerCluster.Length;

            for (int i = 0; i < m_KostenPerCluster.Length; i++)
            {
                double x;
                // The variable costs go straight into the variable array; the fixed costs pass
                // through x because the indexer cannot be an out argument.
                m_KostenPerCluster[i].DrawSample(out x, out buf.variable[i]);
                buf[i] = x;
            }
        }

        public override string ToString()
        {
            return string.Format("Preis * Menge\r\n;");
        }

        /// <summary>
        /// Cluster buffer that adds one variable-cost value per cluster; PerCluster holds the fixed
        /// costs.
        /// </summary>
        public class KostenBuffer : ClusterBuffer
        {
            public readonly double[] variable;

            public KostenBuffer(int MaxCount, Competence competence)
                : base(MaxCount, competence)
            {
                variable = new double[MaxCount];
            }
        }
    }
}
