/*
 * Base of a simulation's random-number source. The constructor takes the dispensers collected by a
 * DestinyComposer, locks the composer and indexes the dispensers by case-insensitive name. Start
 * must run after MaxLoops and MaxPeriods are known. It sorts each dispenser by the drawing type of
 * its first generation into one per-loop list of allocation functions and one list per period, and
 * keeps these in protected arrays for derived classes. CreateDispensation fills a buffer with one
 * poll per period, negative periods included, each built by a DestinyPollProvider from the
 * dispensers' buffer providers.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Evdavik.Basics;
// using Evdavik.Basics.Adapter;  (nothing used from it)
using Evdavik.Sim;
using Math = System.Math;

namespace Evdavik.Destiny
{
    public abstract class Destiny : IDumpable
    {
        protected bool m_started;
        protected int m_MaxPeriods;
        protected long m_MaxLoops;
        protected object m_syncRoot;

        /// <summary>
        /// Dispensers in registration order; a dispenser's Index.Index equals its position here,
        /// which FindByIndex and DestinyPollProvider rely on.
        /// </summary>
        protected readonly Dispenser[] m_rn;
        protected readonly IReadOnlyDictionary<string, Dispenser> m_names;
        private readonly int m_NegPeriods;

        /// <summary>
        /// Filled by Start with every allocation function of the dispensers whose first generation
        /// is PerLoop, in dispenser order.
        /// </summary>
        protected AllocationFunction[] m_perLoopSample; //per loop
        /// <summary>
        /// Filled by Start with one array per period from 0 to MaxPeriods-1; PerPeriod functions
        /// appear in every period, PerPeriodDistinct ones only in the periods of their interval.
        /// </summary>
        protected AllocationFunction[][] m_perPeriodSample;

        /// <summary>
        /// Aliases share the numeric value of their target, so Constant and PerLoop, Permutation
        /// and PerPeriod, and Unique, Measure and PerPeriodDistinct cannot be told apart in
        /// switches or comparisons.
        /// </summary>
        public enum DrawingType
        {
            /// <summary>
            /// Manual matches no case in Start, so a Manual dispenser puts no functions into the
            /// per-loop or per-period arrays; a dispenser with no generations also reports Manual.
            /// </summary>
            Manual = 0,
            PerPeriod,
            PerLoop,
            PerPeriodDistinct,
            // name the jitter effects (050) register under: drawn anew each period
            Permutation = PerPeriod,
            // names of the risk catalogue (037): one allocator for a single period; drawn once per loop
            Unique = PerPeriodDistinct, Constant = PerLoop,
            // 088: one allocator measured for a single period
            Measure = PerPeriodDistinct
        }

        /// <summary>
        /// Pairs a drawing type with an inclusive period interval; -1 in both bounds means no
        /// interval, and only PerPeriodDistinct drawings are checked against their bounds.
        /// </summary>
        [DebuggerDisplay("Drawing {type}")]
        public readonly struct Drawing: IEquatable<Drawing>
        {
            public readonly DrawingType type;
            public readonly int fromperiod;
            public readonly int toperiod;

            private Drawing(DrawingType type)
            {
                this.type = type;
                fromperiod = toperiod = -1;
            }

            /// <summary>
            /// Single-period interval: from and to are both set to period.
            /// </summary>
            public Drawing(DrawingType type, int period)
            {
                this.type = type;
                fromperiod = toperiod = period;
            }

            public Drawing(DrawingType type, int fromperiod, int toperiod)
            {
                this.type = type;
                this.fromperiod = fromperiod;
                this.toperiod = toperiod;
            }


            /// <summary>
            /// Compares all three fields, so Monte and PerLoop compare equal.
            /// </summary>
            public bool Equals(Drawing other)
            {
                return type == other.type && fromperiod == other.fromperiod && toperiod == other.toperiod;
            }

            public static readonly Drawing Manual = new Drawing(DrawingType.Manual);
            public static readonly Drawing PerLoop = new Drawing(DrawingType.PerLoop);
            public static readonly Drawing PerPeriod = new Drawing(DrawingType.PerPeriod);
            /// <summary>043: drawn once per Monte Carlo loop.</summary>
            public static readonly Drawing Monte = new Drawing(DrawingType.PerLoop);

            /// <summary>
            /// Converting a bare DrawingType gives bounds of -1, so a PerPeriodDistinct drawing
            /// made this way fails Start's check that the first interval begins at period 0.
            /// </summary>
            public static implicit operator Drawing(DrawingType dt) => new Drawing(dt);
        }


        public class DestinyPollProvider : IPollProvider
        {
            private readonly Dispenser[] m_dispenser;

            public DestinyPollProvider(IEnumerable<Dispenser> dispenser)
            {
                m_dispenser = dispenser.ToArray();
                for (int i = 0; i < m_dispenser.Length; i++)
                {
                    // Each dispenser must sit at the position of its own index, because the
                    // sampler for dispenser i is stored at buffers[i]; a reordered or filtered
                    // list, e.g. one starting with dispenser 1, throws here.
                    if (m_dispenser[i].Index.Index != i) throw new InvalidOperationException();
                }
            }


            public IPoll CreatePoll(ICompetence cpt)
            {
                var count = m_dispenser.Length;
                var buffers = new ISampler[count];
                for (int i = 0; i < count; i++)
                {
                    Dispenser dispenser = m_dispenser[i];
                    // A dispenser without a buffer provider cannot produce a sampler, so the poll
                    // is refused and the dispenser's name goes into the message.
                    if (dispenser.Buffer == null)
                    {
                        throw new InvalidOperationException("Error in buffer of " + dispenser.Name);
                    }

                    buffers[i] = dispenser.Buffer.CreateBuffer(cpt);
                }

                return new PeriodSample(buffers);
            }
        }

        public IDestinyDefinition Definition { get; }

        protected Destiny(DestinyComposer composer)
        {
            // Dispensers and NegPeriods are copied before Lock; once the composer is locked, its
            // RegisterA and RegisterNegPeriod throw, so both values stay fixed.
            m_rn = composer.GetDispenser().ToArray();
            m_NegPeriods = composer.NegPeriods;
            composer.Lock();
            this.Definition = composer;

            // Case-insensitive lookup; Add throws on a duplicate name.
            var dict = new Dictionary<string, Dispenser>(StringComparer.OrdinalIgnoreCase);
            foreach (var rn in m_rn) dict.Add(rn.Name, rn);
            m_names = dict;
            m_started = false;
            m_syncRoot = new object();
        }

        /// <summary>
        /// The first generation decides the drawing type of the whole dispenser.
        /// </summary>
        private DrawingType GetDrawingType(Dispenser dispenser)
        {
            var f = dispenser.Generations.FirstOrDefault();
            if (f == null) return DrawingType.Manual;
            else return f.drawing.type;
        }

        /// <summary>
        /// Unknown names return Int&lt;Dispenser&gt;.Invalid, whereas FindSafe throws
        /// ArgumentException.
        /// </summary>
        public Int<Dispenser> Find(string name)
        {
            if (m_names.TryGetValue(name, out var f)) return f.Index;
            else return Int<Dispenser>.Invalid;
        }


        public Int<Dispenser> FindSafe(string name)
        {
            if (m_names.TryGetValue(name, out var f)) return f.Index;
            else throw new ArgumentException("Destiny: Element " + name + " not found");
        }


        public string FindByIndex(Int<Dispenser> index)
        {
            return m_rn[index.Index].Name;
        }


        public int NegPeriods => m_NegPeriods;


        public int MaxPeriods => m_MaxPeriods;

        public int RowLength => m_rn.Length;


        /// <summary>
        /// Writes NegPeriods into param, then adds polls in period order. Example: NegPeriods 2 and
        /// PosPeriods 3 give an array offset by -2 of length 5, filled with polls for periods -2,
        /// -1, 0, 1 and 2.
        /// </summary>
        public void CreateDispensation(IDispensationBuffer param, IPollProvider PollProvider, int thread, int PosPeriods)
        {
            if (PollProvider == null) throw new InvalidOperationException("PollProvider not set");
            param.NegPeriods = NegPeriods;
            param.PeriodicPolls = Matrix.IndexOffsetArray<IPoll>.Create(-NegPeriods, NegPeriods + PosPeriods);
            var cpt = new Competence {thread = thread};
            cpt.period = -NegPeriods;
            while (cpt.period < PosPeriods)
            {
                param.PeriodicPolls.Add(PollProvider.CreatePoll( cpt));
                cpt.period++;
            }
        }


        public abstract void StartLoop(RandomParameter param);


        public abstract void StartPeriod(RandomParameter param);


        public virtual void EndLoop(RandomParameter param)
        {
        }


        public IEnumerable<Dispenser> GetDispenser()
        {
            return m_rn;
        }



        protected static string SerializeInfo
        {
            get
            {
                var sw = new StringWriter();
                new IndentedTextWriter(sw).Close();
                sw.Close();
                return sw.GetStringBuilder().ToString();
            }
        }


        /// <summary>
        /// The limits must be stored before the protected Start runs, because it sizes the
        /// per-period arrays from m_MaxPeriods; overrides such as DestinyLoading call this first.
        /// </summary>
        public virtual void Start(int MaxLoops, int MaxPeriods)
        {
            m_MaxLoops = MaxLoops;
            m_MaxPeriods = MaxPeriods;
            m_started = true;

            Start();
        }


        protected void Start()
        {
            var perLoop = new List<AllocationFunction>();
            var perPeriod = new List<AllocationFunction>[m_MaxPeriods];
            IDispensation param = null;

            for (int j = 0; j < m_MaxPeriods; j++)
            {
                perPeriod[j] = new List<AllocationFunction>();
            }
            

            // Dispensers are visited in index order, so the functions in each list keep that
            // order.
            foreach (var rn in m_rn)
            {
                var dt = GetDrawingType(rn);
                switch (dt)
                {
                    case DrawingType.PerLoop:
                        perLoop.AddRange(rn.GetDrawSample(param));
                        break;
                    case DrawingType.PerPeriod:
                        // ToArray runs the generation chain once, so every period receives the
                        // same function instances instead of a new chain per period.
                        var a = rn.GetDrawSample(param).ToArray();
                       
                        for (int j = 0; j < m_MaxPeriods; j++)
                        {
                            perPeriod[j].AddRange(a);
                        }
                        break;

                    case DrawingType.PerPeriodDistinct:
                        var nextperiod = 0;
                        // Only PerPeriodDistinct generations are taken; their intervals must cover
                        // the periods from 0 upward without gaps or overlaps.
                        foreach (var itervm in rn.Generations.Where(x=>x.drawing.type == DrawingType.PerPeriodDistinct))
                        {
                            if (itervm.drawing.fromperiod != nextperiod) throw new InvalidOperationException(string.Format("Per Period intervals not in consecutive order {0}", rn));
                            nextperiod = itervm.drawing.toperiod + 1;
                            var sample = rn.GetDrawSample(itervm.drawing.fromperiod, itervm.drawing.toperiod, param);
                            // An interval reaching past MaxPeriods-1 is clipped, and an interval
                            // starting beyond it adds nothing.
                            for (int p = itervm.drawing.fromperiod; p <= Math.Min(m_MaxPeriods-1, itervm.drawing.toperiod); p++)
                            {
                                perPeriod[p].Add(sample);
                            }
                        }
                        // Example: with MaxPeriods 8, the intervals [0,4] and [5,9] pass, filling
                        // periods 5 to 7 and leaving nextperiod at 10. The interval [0,4] alone
                        // stops at nextperiod 5 and throws here, while [0,4] followed by [6,9]
                        // throws in the loop above.
                        if (nextperiod < m_MaxPeriods) throw new InvalidOperationException(string.Format("Per Period intervals not complete for all periods {0}", rn));
                        break;
                }

            }
            
            m_perLoopSample = perLoop.ToArray();
            m_perPeriodSample = new AllocationFunction[m_MaxPeriods][];
            for (int i = 0; i < m_MaxPeriods; i++) m_perPeriodSample[i] = perPeriod[i].ToArray();
        }


        public virtual void Stop()
        {
        }


        /// <summary>
        /// RowLength is widened to long before multiplying, so 100 dispensers × 50 periods ×
        /// 1,000,000 loops = 5,000,000,000 does not overflow int.
        /// </summary>
        protected long TotalValues => (long)RowLength * m_MaxPeriods * m_MaxLoops;


        /// <summary>
        /// Writes each dispenser's index, name and drawing type, then one indented entry per
        /// generation. Interval bounds are printed only for PerPeriodDistinct generations, and
        /// IDumpable providers write their own text.
        /// </summary>
        public virtual void Dump(IndentedTextWriter writer)
        {
            for (int i = 0; i < m_rn.Length; i++)
            {
                var rn = m_rn[i];
                writer.WriteLine("#{0}: {1}; Ziehung: {2}", rn.Index, rn.Name, GetDrawingType(rn));
                writer.Indent++;
                foreach (var itervm in rn.Generations)
                {
                    if (itervm.drawing.type== DrawingType.PerPeriodDistinct)
                    {
                        writer.Write("From Period {0} to Period {1}: ",itervm.drawing.fromperiod,itervm.drawing.toperiod);
                    }
                    var dump = itervm.provider as IDumpable;
                    if (dump != null) dump.Dump(writer);
                    else writer.WriteLine(itervm.provider.GetType().Name + ": " + itervm.provider);
                }
                writer.Indent--;
            }
        }
    }
}
