/*
 * Runs a Monte Carlo simulation over a set of risk factors. For each factor output and year, it
 * keeps either every loop's value or only a running sum, and turns these into Result objects. It
 * also defines two document nodes that show risk factor effect forms. The constructor orders the
 * factors so that dependent ones follow what they use, registers their randoms through Prepare and
 * keeps the resulting Destiny. Run must come after construction: it drives loops × FormRFProcess.T
 * periods through the Destiny, lets each Buf read its value in every period, and fills ergebnisse
 * year by year.
 */
using norlebex.Risiken;
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Basics;
// using Evdavik.Central;  (a type, not a namespace)
using Evdavik.Controls;
using Evdavik.Curve;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Fluctuation;
using Evdavik.Infrastructure.Attributes;
// using Evdavik.Log;
using Evdavik.Nodes;
// using Evdavik.Page;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Sim;
// using Evdavik.Summary;
// using Evdavik.Web.Agents;
// using Evdavik.XmlServices;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
// using TSMaths;
// using TSMaths.Internet;
// using TSMaths.LinAlg;
// using TSMaths.Optim;
using Evdavik.TimeSeries.Data;
using System.Media;
using Evdavik.Infrastructure;
using Evdavik.TimeSeries;
using Telerik.WinControls.UI;

namespace norlebex.Risikofaktor
{
	public class RFSimulationAllItems
	{
        /// <summary>
        /// Collects one output (id, name) of a risk factor over all years; index is the dispenser
        /// slot it reads, Invalid until InitializeRandom sets it.
        /// </summary>
        [DebuggerDisplay("Buf {id} {name}")]
        private class Buf
        {
            public readonly string id;
            public readonly string name;
            public Evdavik.Int<Evdavik.Destiny.Dispenser> index { get; set; } = Evdavik.Int<Evdavik.Destiny.Dispenser>.Invalid;
            public readonly YearBuf[] years;
            public Buf(string id, string name, int years, int loops)
            {
                this.id = id;
                this.name = name;
                this.years = new YearBuf[years];
                // Only the output named "X" keeps every loop's value so Analyze can hand the full
                // vector to the level cache; all other outputs keep just a sum per year.
                for (int i = 0; i < years; i++)
                    this.years[i] = name == "X" ? new YearFullBuf(loops) : new YearMeanBuf() as YearBuf;
            }
            /// <summary>
            /// periods is not used; the value comes from the year's poll at index.
            /// </summary>
            public void Save(IDispensation periods, int loop, int year)
            {
                years[year].Save(loop, index);
            }
            /// <summary>
            /// Names the result id_name for the year. A full buffer goes through InitializeAll with
            /// the level cache; a sum buffer only gets the mean, e.g. a sum of 12500 over 5000
            /// loops gives mw 2.5.
            /// </summary>
            public Result Analyze(int year, NiveauCache nc)
            {
                Result res = new Result(new ResultName(id + "_" + name, year, 0));
                var yf = years[year] as YearFullBuf;
                if (yf != null)
                    res.InitializeAll(yf.vector, nc, false, true);
                else
                    res.mw = (years[year] as YearMeanBuf).sum / loops;
                return res;
            }
        }
        /// <summary>
        /// One year of one output; Run assigns poll before the first Save, and poll supplies the
        /// value at the dispenser index.
        /// </summary>
        private abstract class YearBuf
        {
            internal IPoll poll;
            public abstract void Save(int loop, Evdavik.Int<Evdavik.Destiny.Dispenser> index);
        }
        private class YearMeanBuf : YearBuf
        {
            public double sum;
            public override void Save(int loop, Evdavik.Int<Evdavik.Destiny.Dispenser> index)
            {
                this.sum += poll[index];
            }
        }
        /// <summary>
        /// The vector has one slot per loop and Save writes slot loop, so each loop fills only its
        /// own value.
        /// </summary>
        private class YearFullBuf : YearBuf
        {
            internal readonly BufVector vector;
            public YearFullBuf(int loops)
            {
                vector = new BufVector(loops);
            }
            public override void Save(int loop, Evdavik.Int<Evdavik.Destiny.Dispenser> index)
            {
                vector.data[loop] = poll[index];
            }
        }

        /// <summary>
        /// Number of Monte Carlo loops in Run, also the divisor for means and the length of full
        /// buffers.
        /// </summary>
        public const int loops = 5000;
        private readonly Buf[] m_buf;
        /// <summary>
        /// Requested levels; Run adds their complements 1-x before building the level cache.
        /// </summary>
        private readonly double[] m_niveau;

        private readonly Destiny m_destiny;
        /// <summary>
        /// Serves as both sample and dispensation buffer in Prepare and as the loop and period
        /// cursor in Run.
        /// </summary>
        internal RandomParameter periods;

        public RFSimulationAllItems(string rfid, double[] niveau, string[] observe, Evdavik.TimeSeries.Risikofaktor[] rfs)
        {
            // One Buf per factor and per name from EWNames, each spanning FormRFProcess.T years;
            // this order is also the order of results within a year.
            m_buf = rfs.SelectMany(r => r.EWNames(), (r, e) => new Buf(r.id, e, FormRFProcess.T, loops)).ToArray();
            this.periods = new Evdavik.Destiny.RandomParameter();
            // Factors get process args and register randoms in this dependency order. Since
            // m_destiny is passed as out, inside Prepare it shares storage with the parameter and
            // holds the new Destiny once assigned.
            Prepare(periods, periods, 0, OrderbyDependency(rfs).ToArray(), out m_destiny);
            this.m_niveau = niveau;
        }
        /// <summary>
        /// Rank is 1 plus the highest rank of any dependent factor that this one uses; it can only
        /// grow, which lets the fixed-point loop settle.
        /// </summary>
        private class RFFormulaRank
        {
            public readonly Evdavik.TimeSeries.Risikofaktor rf;
            public readonly Evdavik.Algebra.Dependency[] dep;
            private int m_rank = 0;
            public int Rank
            {
                get { return m_rank; }
                set
                {
                    if (value < m_rank)
                        throw new InvalidOperationException("Rank can only be increased");
                    m_rank = value;
                }
            }
            public RFFormulaRank(Evdavik.TimeSeries.Risikofaktor rf, IEnumerable<Evdavik.Algebra.Dependency> dep)
            {
                Rank = 1;
                this.rf = rf;
                this.dep = dep.ToArray();
            }
        }
        /// <summary>
        /// Factors without ungrouped dependencies come first in input order, the rest sorted by
        /// Rank. Example: C has none, B uses C, A uses B; C goes straight to the order list, B
        /// keeps rank 1 because C is not in m_unknown, A rises to 2, giving C, B, A.
        /// </summary>
        public static IEnumerable<Evdavik.TimeSeries.Risikofaktor> OrderbyDependency(IEnumerable<Evdavik.TimeSeries.Risikofaktor> rfs)
        {
            List<Evdavik.TimeSeries.Risikofaktor> m_order = new List<Evdavik.TimeSeries.Risikofaktor>();
            Dictionary<string, RFFormulaRank> m_unknown = new Dictionary<string, RFFormulaRank>();
            foreach (var item in rfs)
            {
                var dep = item.DependsFrom();
                // Only dependencies without a Group count for ordering.
                dep = dep.Where(x => x.Group == null);
                if (dep.Any())
                    m_unknown.Add(item.id, new RFFormulaRank(item, dep));
                else
                {
                    m_order.Add(item);
                }
            }
            int iteration = 0;
            bool didit;
            // Passes repeat until no rank changes, because a rank raised in one pass can raise
            // others in the next.
            do
            {
                didit = false;
                iteration++;
                foreach (var item in m_unknown)
                {
                    foreach (var d in item.Value.dep)
                    {
                        // A factor naming itself is rejected at once.
                        if (d.Item == item.Key) 
                            throw new InvalidOperationException("circular refence");
                        RFFormulaRank prev;
                        // Dependencies on factors outside m_unknown, whether already ordered or
                        // not among the input, add nothing to the rank.
                        if (m_unknown.TryGetValue(d.Item, out prev))
                        if (item.Value.Rank < prev.Rank + 1)
                        {
                            didit = true;
                            item.Value.Rank = prev.Rank + 1;
                        }
                    }
                }
                // In a cycle among dependent factors the ranks keep rising on every pass, so this
                // limit is what ends the loop.
                if (iteration == 100) 
                    throw new InvalidOperationException("probably circular refence");
            } while (didit);
            return m_order.Concat(m_unknown.Values.OrderBy(x => x.Rank).Select(x => x.rf));
        }

        private Evdavik.TimeSeries.RFProcessArg[] m_args;

        /// <summary>
        /// Creates one RFProcessArg per factor in the given order and lets it register its randoms
        /// with the composer. It then points each Buf of that factor at the slot its name got in
        /// RandomIndex, so every Buf name must be a key there.
        /// </summary>
        private void InitializeRandom(Evdavik.Destiny.DestinyComposer composer, Evdavik.TimeSeries.Risikofaktor[] rfs)
        {
            this.m_args = new Evdavik.TimeSeries.RFProcessArg[rfs.Length];
            int i = 0;
            foreach (var rf in rfs)
            {
                var arg = new Evdavik.TimeSeries.RFProcessArg(rf.id, rf.Parameter, rf.Chain, 0, FormRFProcess.T);
                
                this.m_args[i++] = arg;
                arg.InitializeRandom(new RandomInitializer(rf.id, composer));
                foreach (var buf in m_buf.Where(x => x.id == rf.id))
                    buf.index = arg.RandomIndex[buf.name];
            }
        }
        /// <summary>
        /// sample must be a RandomParameter; processes are initialized at period 0 in the factor
        /// order of m_args.
        /// </summary>
        private void InitializeSample(Evdavik.Destiny.IDispensation sample)
        {
            ((RandomParameter)sample).SetPeriod(0);
            foreach (var arg in this.m_args)
                foreach (var proc in arg.processes)
                    proc.InitializeSample(arg, sample);
        }
        /// <summary>
        /// The order is needed: randoms are registered and the composer signalled finished before
        /// DestinyLife is built from it. The dispensation over T periods comes next, and only then
        /// are samples initialized from the filled m_args.
        /// </summary>
        public void Prepare(Evdavik.Destiny.IDispensation sample, Evdavik.Destiny.IDispensationBuffer buffer, int thread, Evdavik.TimeSeries.Risikofaktor[] rfs, out Destiny destiny)
        {
            var composer = new DestinyComposer();
            InitializeRandom(composer, rfs);
            composer.SignalFinished();
            destiny = new DestinyLife(composer);
            // When called from the constructor, this.m_destiny is the out destiny assigned just
            // above.
            Destiny.DestinyPollProvider poll = new Destiny.DestinyPollProvider(this.m_destiny.GetDispenser());
            destiny.CreateDispensation(buffer, poll, thread, FormRFProcess.T);
            InitializeSample(sample);
        }
        public RandomParameter Periods
        {
            get
            {
                return periods;
            }
        }
        /// <summary>
        /// ergebnisse is filled only when this returns.
        /// </summary>
        public void Run()
        {
            m_destiny.Start(loops, Evdavik.TimeSeries.FormRFProcess.T);
            // Each YearBuf gets its year's poll once before the loops; every later Save reads
            // through it.
            for (var year = 0; year < Evdavik.TimeSeries.FormRFProcess.T; year++)
                for (int i = 0; i < m_buf.Length; i++)
                    m_buf[i].years[year].poll = this.periods.Poll(year);

            for (int loop = 0; loop < loops; loop++)
            {
                periods.Loop = loop;
                // Period is reset to 0 before StartLoop, and each year is set and started before
                // the Bufs read it, so every Save sees that loop's value for that year.
                periods.SetPeriod(0);
                m_destiny.StartLoop(periods);
                for (int year = 0; year < Evdavik.TimeSeries.FormRFProcess.T; year++)
                {
                    periods.SetPeriod(year);
                    m_destiny.StartPeriod(periods);
                    for (int i = 0; i < m_buf.Length; i++)
                        m_buf[i].Save(periods, loop, year);
                }
                m_destiny.EndLoop(periods);
            }
            // Levels plus complements, deduplicated and sorted: {0.95, 0.99} gives {0.01, 0.05,
            // 0.95, 0.99}, and 0.5 appears only once.
            var niveaucompare = new NiveauCache(m_niveau.Union(m_niveau.Select(x => 1 - x)).OrderBy(x => x).ToArray(), false);
            // Results are year-major: all Bufs for year 0, then all for year 1, and so on.
            List<Result> add = new List<Result>(Evdavik.TimeSeries.FormRFProcess.T * m_buf.Length);
            for (int year = 0; year < Evdavik.TimeSeries.FormRFProcess.T; year++)
                for (int i = 0; i < m_buf.Length; i++)
                    add.Add(m_buf[i].Analyze(year, niveaucompare));
            m_ergebnisse = add.ToArray();
        }
        private Result[] m_ergebnisse;
        public Result[] ergebnisse { get { return m_ergebnisse; } }
	}
    /// <summary>
    /// Node showing RFWirkungControl; the form is created on first access.
    /// </summary>
    [NodeAttribute("RFWirkung2", "Risikofaktoren-Wirkung")]
    public class RFWirkungNode : FormNode
    {
        private RFWirkungControl m_form;
        protected RFWirkungControl Form { get { return m_form ?? (m_form = new RFWirkungControl()); } }
        public override System.Windows.Forms.Control control()
        {
            return Form;
        }
        /// <summary>
        /// Makes sure the current scenario contains all defined factors before passing their
        /// definitions, the fluctuation settings and the naming to the form.
        /// </summary>
        public override void ToForm()
        {
            base.ToForm();
            var defs = new RFDefinitions(m_document);
            m_document.RisikofaktorenInventar().CurrentSzenario.EnsureCreation(defs.All); // the defined factors, as the definition page makes them
            var ats = new Evdavik.TimeSeries.Assortment(defs);
            Form.SetData(ats.Select(x => x.Def), Central.Instance.Catalog().JAConfig().Wirkungsdefinition.schwankungen, AlternativeNamingDefault.Instance(m_document), m_document.RisikofaktorenInventar());
        }
        public RFWirkungNode()
        {
        }
    }
    /// <summary>
    /// Older node for the same page, backed by FormRFSchwankungWirkung and the document's factor
    /// inventory.
    /// </summary>
    [NodeAttribute("RFWirkung", "Risikofaktoren-Wirkung (alt)")]
    public class RFWirkungNodeAlt : FormNode
    {
        private FormRFSchwankungWirkung m_form;
        protected FormRFSchwankungWirkung Form { get { return m_form ?? (m_form = new FormRFSchwankungWirkung()); } }
        public override System.Windows.Forms.Control control()
        {
            return Form;
        }
        public override void ToForm()
        {
            base.ToForm();
            m_form.FaktorenInventar = m_document.Get(RF.RFI);
        }
        public RFWirkungNodeAlt()
        {
        }
    }
}
