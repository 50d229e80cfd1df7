using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.AppComposition.Markup;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Framework.Simulation;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Sim;

namespace Evdavik.Aggr
{
    /// <summary>
    /// A kind of simulation (registered with [Frame(name, description)]): builds the SimSetup of
    /// a document (alternatives, context, components) and the simulator, and, as the
    /// IAlternativeFrame of the setup, creates the results and effects of every alternative period.
    /// </summary>
    /// <summary>A frame as the result loops see it (084 SplittedLoop asks it how a position's quantiles count).</summary>
    public interface IResultFrame
    {
        bool ReverseQuantilNiveau(SimPrepareTemplate template, IPosition member);
    }

    public abstract class SimulationFrame : IAlternativeFrame, IResultFrame
    {
        /// <summary>All registered frames (set up by the program after the modules are loaded).</summary>
        public static SimulationFrames Frames => Central.Instance.Get(SimulationFrames.Key);

        /// <summary>Name of the frame used when nothing else is chosen (the configuration's switch).</summary>
        [Evdavik.Infrastructure.Attributes.ExternalSwitch("Simulationsrahmen")]
        public static string DefaultStringName { get; set; } = "SingleYear";

        public static SimulationFrame DefaultFrame => Frames?[DefaultStringName] ?? Frames?.FirstOrDefault();

        /// <summary>The name the frame is registered under.</summary>
        public string Name { get; internal set; }

        #region setup and simulator

        /// <summary>Builds the complete setup of a document; here the empty setup of the settings.</summary>
        public virtual SimSetup CreateSetup(IDocument doc, SimSettings opt)
        {
            return CreateSetup(opt);
        }

        /// <summary>The empty setup of the given run settings with this frame as alternative frame.</summary>
        protected SimSetup CreateSetup(SimSettings opt)
        {
            if (opt == null) throw new ArgumentNullException(nameof(opt));
            return new SimSetup(opt.Loops, opt.NumThreads, opt.Options, opt.Niveaus, this);
        }

        public virtual SimBase2 CreateSimulator(IDocument doc, SimSettings opt)
        {
            return CreateSimulator(CreateSetup(doc, opt));
        }

        protected virtual SimBase2 CreateSimulator(SimSetup setup)
        {
            return new SimBase2(setup);
        }

        /// <summary>Adds the alternatives (plan sequences) of the document to the setup.</summary>
        public virtual void CreateAlternativen(IDocument doc, int years, SimSetup setup)
        {
        }

        #endregion

        #region results

        /// <summary>The result definitions linked to the frame: the user's "Results" settings.</summary>
        public virtual Sim.QuantilManager QuantilManager(IDocument doc)
        {
            return Central.Instance.Settings()?.Get<Sim.QuantilManager>(Sim.QuantilManager.DefaultSettingsName);
        }

        /// <summary>Number of results the frame requests beyond those of the QuantilManager.</summary>
        public virtual int ExtraQuantile(IDocument doc, Sim.QuantilManager qm)
        {
            return 0;
        }

        /// <summary>Whether the quantiles of a result count from the lower end (losses are low values).</summary>
        protected virtual bool ReverseQuantilNiveau(SimPrepareTemplate template, IPosition member)
        {
            return Evdavik.Aggr.Tools.TemplateAttributes.ReverseQuantilNiveau(template?.SimTemplate.GetTemplate(member.Name)); // its template's "reverseniveau"
        }
        bool IResultFrame.ReverseQuantilNiveau(SimPrepareTemplate template, IPosition member) => ReverseQuantilNiveau(template, member);

        /// <summary>A result request for one position with this frame's quantile direction and aborted value (077 SanierungsFrame).</summary>
        protected ResultRequest CreateRequest(SimPrepareTemplate template, IPosition member, AlternativePeriod ini)
        {
            var rr = new ResultRequest(member.Name, ini);
            rr.Field.ReverseNiveau = ReverseQuantilNiveau(template, member);
            rr.Field.AbortedValue = AbortedValue(template, member);
            return rr;
        }

        /// <summary>The value an aborted loop stands for in a result.</summary>
        protected virtual double AbortedValue(SimPrepareTemplate template, IPosition member)
        {
            return 0d;
        }

        /// <summary>
        /// Requests every result of the QuantilManager that the simulation template knows, with the
        /// figures its definition asks for; false when no result definitions are linked.
        /// </summary>
        public virtual bool CreateResults(SimulationContext context, AlternativePeriod ini)
        {
            var qm = QuantilManager(context["Document"] as IDocument);
            if (qm == null) return false;
            var template = (context["Setup"] as SimSetup)?.PrepareTemplate;
            foreach (QuantilDefinition q in qm.List)
            {
                if (q.IsEmpty || ini.ResultInitializer[q.Name] != null) continue;
                var member = template?.SimTemplate.GetTemplate(q.Name) as IPosition;
                if (template != null && member == null) continue;
                var rr = new ResultRequest(q.Name, ini);
                rr.Field.Results = (q.Mean ? ResultType.StdAbw : 0) | (q.Quantil ? ResultType.Quantile : 0)
                                 | (q.Histogram ? ResultType.Histogram : 0) | (q.Skewness ? ResultType.Schiefe : 0);
                if (member != null)
                {
                    rr.Field.ReverseNiveau = ReverseQuantilNiveau(template, member);
                    rr.Field.AbortedValue = AbortedValue(template, member);
                }
                ini.ResultInitializer.AddResult(rr);
            }
            return true;
        }

        #endregion

        #region effects and periods

        /// <summary>Lets every component of the setup add its effects, in the order they were added.</summary>
        public virtual void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            foreach (SimComponent c in setup.Component)
                c.CreateEffects(setup, ini);
        }

        /// <summary>
        /// Fills the simulated periods of every thread with copies of the original periods in the
        /// simulation template; periods beyond the originals copy the period before them.
        /// </summary>
        public virtual void OrgPeriodsToSimPeriods(Alternative alternative, ProviderTemplate template, SimulationContext context)
        {
            for (int i = 0; i < alternative.simperiods.Length; i++)
            {
                var periods = new PropertyProvider[alternative.Periods];
                for (int j = 0; j < periods.Length; j++)
                    periods[j] = template.CreateCopy(j < alternative.orgperiods.Length ? alternative.orgperiods[j] : periods[j - 1]);
                alternative.simperiods[i] = periods;
            }
        }

        void IAlternativeFrame.CreateEffects(SimulationContext context, AlternativePeriod ini)
        {
            CreateEffects((SimSetup)context["Setup"], ini);
        }

        void IAlternativeFrame.OrgPeriodsToSimPeriods(SimulationContext context, Alternative a, ProviderTemplate SimTemplate)
        {
            OrgPeriodsToSimPeriods(a, SimTemplate, context);
        }

        #endregion

        public override string ToString() => Name ?? GetType().Name;
    }

    /// <summary>
    /// The frames of the loaded modules (catalogue "Frame"), by name; kept in Central under Key.
    /// </summary>
    public class SimulationFrames : IEnumerable<SimulationFrame>
    {
        public static readonly CentralKey<SimulationFrames> Key = "SimulationFrames";

        private readonly Dictionary<string, SimulationFrame> m_frames = new Dictionary<string, SimulationFrame>(StringComparer.OrdinalIgnoreCase);

        public SimulationFrames(Central central, IEnumerable<AppEnum> frames)
        {
            foreach (var e in frames)
            {
                if (e.CreateInstance() is SimulationFrame f)
                {
                    f.Name = e.Name;
                    m_frames[e.Name] = f;
                }
            }
        }

        /// <summary>The frame registered under the name, or null.</summary>
        public SimulationFrame this[string name] => name != null && m_frames.TryGetValue(name, out var f) ? f : null;

        public IEnumerable<string> Names => m_frames.Keys;

        public IEnumerator<SimulationFrame> GetEnumerator() => m_frames.Values.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
