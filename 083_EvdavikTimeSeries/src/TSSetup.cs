/*
 * Connects the risk-factor processes to the random composer and holds the static settings the
 * time-series part reads. RandomInitializer is created for one risk factor. It prefixes each
 * dispenser name with that factor's rfid, chooses a sample buffer when none is given, and files
 * the dispenser under a display label and group. The extension methods register a chain of
 * allocators as a single dispenser: the first allocator creates it and the rest are added to it.
 * The two buffer providers decide whether samples are kept per thread or per thread and period.
 */
using System;
using System.Collections.Generic;
using Evdavik.FlowLayoutDoc;
using Evdavik.Destiny;
// using Evdavik.Equation;
// using Evdavik.Basics.Code;
using static Evdavik.Destiny.Destiny;
using Evdavik.Sim;
using Evdavik.Compiler;
using Evdavik.TimeSeries.Data;

namespace Evdavik.TimeSeries
{
	/// <summary>
	/// Helpers that let one dispenser collect several allocators, each with its own Drawing.
	/// </summary>
	public static class IRandomInitilizerExtension
	{
		/// <summary>
		/// The first pair creates the dispenser and every later pair is added to it; an empty
		/// sequence throws. sbp applies only to the first registration.
		/// </summary>
		public static Int<Dispenser> Register(this IRandomInitializer ri, string name, IEnumerable<Tuple<IAllocator, Drawing>> drawing, ISampleBufferProvider sbp = null)
		{
            var e = drawing.GetEnumerator();
            if (!e.MoveNext()) throw new InvalidOperationException();

            var dispenser = ri.Register(name, e.Current.Item1, e.Current.Item2, sbp);
            while (e.MoveNext())
                ri.AddRegister(dispenser, e.Current.Item1, e.Current.Item2);

            return dispenser;
		}

        /// <summary>
        /// The drawing counter is the allocator's position in the sequence. Example: three
        /// allocators get PerPeriod drawings 0, 1 and 2, all on the same dispenser.
        /// </summary>
        public static Int<Dispenser> RegisterPerPeriod(this IRandomInitializer ri, string name, IEnumerable<IAllocator> drawing, ISampleBufferProvider sbp = null)
        {
            var e = drawing.GetEnumerator();
            if (!e.MoveNext()) throw new InvalidOperationException();

            int counter = 0;
            var dispenser = ri.Register(name, e.Current, new Drawing(DrawingType.PerPeriod, counter++), sbp);
            while (e.MoveNext())
                ri.AddRegister(dispenser, e.Current, new Drawing(DrawingType.PerPeriod, counter++));

            return dispenser;
        }
	}

    /// <summary>
    /// Registration front end for one risk factor; every name it handles becomes rfid + "_" + name
    /// in the composer.
    /// </summary>
    public class RandomInitializer : IRandomInitializer
    {
        protected readonly DestinyComposer m_composer;
        private readonly string m_rfid;
        /// <summary>
        /// Group that holds each risk factor's X dispenser; the factor's other dispensers are
        /// grouped under that X.
        /// </summary>
        public const string RFGroupID = "Risikofaktoren";

        public RandomInitializer(string rfid, DestinyComposer composer)
        {
            m_rfid = rfid;
            m_composer = composer;
        }

        public void CallBackWhenFinished(Action action) => m_composer.CallBackWhenFinished(action);
        public void RegisterNegPeriod(int periods) => m_composer.RegisterNegPeriod(periods);

        public Int<Dispenser> Register(string name, IAllocator allocator, Drawing drawing, ISampleBufferProvider sbp = null)
        {
            // A buffer is picked only when none is passed and the allocator is not itself a buffer
            // provider. PerPeriod drawings share the yearly singleton, PerLoop drawings get a
            // fresh loop provider each time, and other drawing types throw.
            if (sbp == null && !(allocator is ISampleBufferProvider))
            {
                switch (drawing.type)
                {
                    case DrawingType.PerPeriod: sbp = YearlyBufferProvider.Instance; break;
                    case DrawingType.PerLoop: sbp = new LoopwiseBufferProvider(); break;
                    default: throw new NotSupportedException("omitting SampleBufferProvider is only allowed for PerLoop or PerPeriod DrawingType");
                }
            }

            // Example: rfid "EQ" and name "sigma" register the dispenser "EQ_sigma".
            var disp = m_composer.RegisterA(allocator, drawing, m_rfid + "_" + name);
            m_composer.SetBuffer(disp, sbp);
            // Definitions builds a new definitions object on each call. A risk factor with no
            // definition (042's renamed copies of the subsidiaries' factors) falls back to its rfid as the label.
            var def = System.Linq.Enumerable.FirstOrDefault(TSSetup.Definitions.All, d => string.Equals(d.ID, m_rfid, StringComparison.OrdinalIgnoreCase));
            var rf_label = def?.label ?? m_rfid;

            // The X dispenser goes into the top risk-factor group with label "<label> (X)". Any
            // other name is labelled "<label>.<name>" and placed under the factor's "<rfid>_X"
            // entry.
            if (name == "X")
            {
                m_composer.Groups.AddDispenserLabel(disp, m_rfid + "_" + name, rf_label + " (X)", RFGroupID, false);
            }
            else
            {
                m_composer.Groups.AddDispenserLabel(disp, m_rfid + "_" + name, rf_label + "." + name, m_rfid + "_X", true);
            }

            return disp;
        }

        /// <summary>
        /// Adds to an existing dispenser: PerPeriod drawings run per SampleCycle, and every other
        /// drawing type runs ForEach.
        /// </summary>
        public void AddRegister(Int<Dispenser> index, IAllocator all, Drawing drawing)
        {
            m_composer.GetDispenser(index).AddAllocator(all, drawing.type == DrawingType.PerPeriod ? AllocationType.SampleCycle : AllocationType.ForEach, drawing);
        }

        /// <summary>
        /// Checks whether a dispenser with this factor's prefix already exists in the composer.
        /// </summary>
        public bool Contains(string name)
        {
            var dispname = m_rfid + "_" + name;
            return m_composer.Find(dispname).IsValid;
        }

        public Int<Dispenser> Find(string name)
        {
            var dispname = m_rfid + "_" + name;
            return m_composer.Find(dispname);
        }

        /// <summary>
        /// FindGlobal looks up the name unprefixed; FindExtern applies another factor's rfid
        /// prefix.
        /// </summary>
        public Int<Dispenser> FindGlobal(string name) => m_composer.Find(name);
        public Int<Dispenser> FindExtern(string extern_rfid, string name) => m_composer.Find(extern_rfid + "_" + name);
    }

	/// <summary>
	/// Keeps one sampler per thread for the lifetime of this provider, so every request from the
	/// same thread gets the same sampler, whatever its period.
	/// </summary>
	class LoopwiseBufferProvider : ISampleBufferProvider
	{
		readonly Dictionary<int, ISampler> m_sampler;
		public LoopwiseBufferProvider() { m_sampler = new Dictionary<int, ISampler>(); }
		public ISampler CreateBuffer(ICompetence rp)
		{ 
            // The sampler is created on first use for a thread and reused afterwards.
            if(m_sampler.TryGetValue(rp.thread,out ISampler sampler)) return sampler;
            sampler = new SimpleSampler(new Competence() { thread=rp.thread});
            m_sampler[rp.thread] = sampler;
            return sampler;
		}

		public SamplerStyle StyleOfSampler => SamplerStyle.Loopwise;
	}

	/// <summary>
	/// Gives every request its own sampler for the requesting thread and period, so a value is drawn
	/// anew each year; one shared instance serves all registrations.
	/// </summary>
	public class YearlyBufferProvider : ISampleBufferProvider
	{
		public static readonly YearlyBufferProvider Instance = new YearlyBufferProvider();

		public ISampler CreateBuffer(ICompetence rp) => new SimpleSampler(new Competence() { thread = rp.thread, period = rp.period });

		public SamplerStyle StyleOfSampler => SamplerStyle.SimpleDouble;
	}

    public static class TSSetup
    {
        public delegate ITSDefinitions DefinitionsDelegate();

        /// <summary>
        /// Getter throws once the parser has been set to null.
        /// </summary>
        static IFlowParser m_Parser = new XmlDocFlowParser(); // the part's own HTML parser unless the program sets another
        public static IFlowParser Parser 
        { 
            get { if (m_Parser == null) throw new InvalidOperationException("TSSetup.Parser not set");  return m_Parser; }
            set => m_Parser = value;
        }

        [Obsolete("creates a new object by each call, try to use RFDefinitions or RFSzenarioDefinitions instead")]
        public static ITSDefinitions Definitions => _Definitions != null ? _Definitions() : throw new InvalidOperationException("TSSetup.Definitions not set"); 
        public static DefinitionsDelegate _Definitions { get; set; }
        /// <summary>
        /// A separately settable definitions object, independent of the Definitions delegate.
        /// </summary>
        public static ITSDefinitions SysDefinitions { get; set; }

        public static string[] DefaultProcesses = { "RandomWalk", "Normal", "Direct" }; // process chain of a newly created risk factor (Y, epsilon, X) unless the program sets another

        /// <summary>
        /// Registers one instance of every process class the module loader listed by its
        /// [YProcess], [EpsProcess] or [XProcess] attribute; IDs already registered are kept.
        /// </summary>
        public static void RegisterProcesses(Evdavik.AppComposition.Modules.ILoadedModules modules)
        {
            // Each of the three kinds has its own registry and lookup, so the same name can appear
            // in more than one kind.
            foreach (var e in modules.GetEnumValues("RFYProcess"))
                if (RFProcess.GetProcess(e.Name) == null) RFProcess.Register((RFProcess)e.CreateInstance());
            foreach (var e in modules.GetEnumValues("RFEpsProcess"))
                if (RFProcess.GetEpsProcess(e.Name) == null) RFProcess.RegisterEps((RFProcess)e.CreateInstance());
            foreach (var e in modules.GetEnumValues("RFXProcess"))
                if (RFProcess.GetXProcess(e.Name) == null) RFProcess.RegisterX((RFProcess)e.CreateInstance());
        }
    }
}
