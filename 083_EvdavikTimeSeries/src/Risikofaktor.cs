/*
 * Risikofaktor keeps a time series definition as a list of process names plus a parameter set, and
 * caches that series' simulated expectation values. The process chain is rebuilt from ProcessIDs
 * and Parameter on every read of Chain; that chain decides which parameters AnyElement writes and
 * reads as XML, and it is also what gets simulated. Results are computed lazily: Erwartungswert or
 * Sim calls Simulate while the cache is uncomputed, and RFTempResults hands the work to the
 * simulator held in TempResult, then fills a per-year array of means. A change to ProcessIDs or to
 * a parameter clears the cache unless updates are locked, and cache state changes are passed on
 * through StateChanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.DropZone;
using System.Xml.Serialization;
using Evdavik.Distribution;
using System.Xml;
using Evdavik.Sim;
using Evdavik.TimeSeries.Data;
using Evdavik.Services;
using System.Diagnostics;
using System.ComponentModel;
using Evdavik.Algebra;
using Evdavik.Documents;
#pragma warning disable CS0108, CS1591

namespace Evdavik.TimeSeries
{
    [DebuggerDisplay("Risikofaktor {id}")]
    public sealed class Risikofaktor : INotifyPropertyChanged
    {
        /// <summary>
        /// Null until first read or a non-null assignment.
        /// </summary>
        private string[] m_ProcessIDs;
        /// <summary>
        /// ProcessIDs is an array of strings which refer to processes from the builtin RFProcess repository
        /// </summary>
        /// <remarks>
        /// Whenever a Time Series Definition is created which doesn't yet depend on former processes it will get the default processes.
        /// These strings denote the field attribute Name of RFProcesses and RFInterfaces.
        /// 
        /// This determine the name of a Time Series process.
        /// </remarks>
        public string[] ProcessIDs
        {
            get
            {
                // The defaults are cloned, so changing an element of the returned array leaves
                // TSSetup.DefaultProcesses unchanged.
                if (m_ProcessIDs == null)
                    m_ProcessIDs = (String[])TSSetup.DefaultProcesses.Clone();

                return m_ProcessIDs;
            }
            set
            {
                // Assigning null is ignored, and the current names are kept.
                if (value == null)
                    return;

                // Comparison is element by element, so assigning an array with equal content
                // raises no notification and keeps cached results. A differing array is stored as
                // given, not copied.
                if ((m_ProcessIDs == null) || !m_ProcessIDs.SequenceEqual(value))
                {
                    m_ProcessIDs = value;
                    OnPropertyChanged("ProcessIDs");
                }
            }
        }

        private RFParameterSet m_param;
        private readonly RFTempResults m_temp;
        /// <summary>
        /// Nesting counter used by LockUpdate; while it is above zero, OnPropertyChanged does
        /// nothing.
        /// </summary>
        private int m_lockupdate;

        [XmlAttribute]
        public string id { get; set; }

        public Risikofaktor()
        {
            // Subscribing here lets cache state changes reach this object's StateChanged event.
            m_temp = new RFTempResults(this);
            m_temp.StateChanged += m_temp_StateChanged;
        }

        public Risikofaktor(string id)
            : this()
        {
            this.id = id;
        }

        /// <summary>
        /// Builds an argument over the full horizon FormRFProcess.T and yields each process's
        /// dependencies in turn. Because this is an iterator, nothing runs until the result is
        /// enumerated.
        /// </summary>
        public IEnumerable<Dependency> DependsFrom()
        {
            var arg = new RFProcessArg(id, Parameter, Chain, 0, FormRFProcess.T);
            foreach (RFProcess process in arg.processes)
            {
                foreach (Dependency dependency in process.DependsFrom(arg))
                    yield return dependency;
            }
        }

        public void ClearTemp()
        {
            m_temp.Clear();
        }

        /// <summary>
        /// Passes the cache's state on to subscribers of Risikofaktor.StateChanged.
        /// </summary>
        void m_temp_StateChanged(TempState state)
        {
            if (StateChanged != null)
                StateChanged(state);
        }

        void ValidateAll()
        {
            Chain.Validate(Parameter);
        }

        /// <summary>
        /// MemberwiseClone makes a shallow copy: the copy shares the same m_temp, m_param,
        /// ProcessIDs array and event delegates as the original.
        /// </summary>
        public Risikofaktor CreateCopy()
        {
            return (Risikofaktor)MemberwiseClone();
        }
        /// <summary>
        /// Runs the simulation only while the cache is uncomputed. An exception marks the cache
        /// computed, so later calls do not retry. m_temp[year] returns NaN when no values exist or
        /// year is past the end.
        /// </summary>
        public double Erwartungswert(int year)
        {
            try
            {
                if (m_temp.State == TempState.uncomputed)
                    Simulate();

            }
            catch (Exception)
            {
                m_temp.State = TempState.computed;
            }
            return m_temp[year];
        }

        /// <summary>
        /// Name "X" reads the main series from the cached array. Any other name reads the mean of
        /// the Summary stored under "{id}_{name}". Any exception, including a failed lookup or
        /// cast, sets the state to abort and returns NaN.
        /// </summary>
        public double Erwartungswert(string name, int year)
        {
            try
            {
                if (m_temp.State == TempState.uncomputed)
                    Simulate();

                if (name == "X")
                    return m_temp[year];

                return ((Summary)m_temp[name, year]).mw;
            }
            catch (Exception)
            {
                m_temp.State = TempState.abort;
                return Double.NaN;
            }
        }

        /// <summary>
        /// partially restoring Chain from ProcessIDs and Parameter
        /// </summary>
        [XmlIgnore]
        public RFProcessChain Chain
        {
            // A new chain is built on every read. For ProcessIDs {"A","NoFormula","NoLimit"} with
            // no Formula parameter, the chain is [A, RFNoFormula, limits], because the two
            // placeholder names are skipped here and supplied by the steps below.
            get
            {
                var chain = new RFProcessChain();
                for (int i = 0; i < ProcessIDs.Length; ++i)
                {
                    if ((ProcessIDs[i] == "NoFormula") || (ProcessIDs[i] == "NoLimit"))
                        continue;
                    RFProcess p = RFProcess.GetAnyProcess(ProcessIDs[i]);
                    // An unknown process name stops the whole chain build, so reading Chain,
                    // AnyElement or Simulate fails for this series.
                    if (p == null)
                        throw new InvalidOperationException(String.Format("TimeSeries of {0} with Process {1} not found, probably this file was created with another software", id, ProcessIDs[i]));
                    // Processes whose output variable is X or Z are not added.
                    if ((p.Interface.OutputVariable != "X") && (p.Interface.OutputVariable != "Z"))
                        chain.Add(p);
                }
                // Both a missing Formula and an empty one lead to RFNoFormula.
                if (!String.IsNullOrEmpty((String)Parameter.TryGet("Formula", ParamType.String)))
                {
                    RFProcess p = RFProcess.GetAnyProcess("FormulaProcess");
                    if (p == null)
                        throw new InvalidOperationException();
                    chain.Add(p);
                }
                else
                {
                    chain.Add(new RFNoFormula());
                }

                try
                {
                    ITSDefinitions defs = TSSetup.Definitions;
                    // If the definition is found but yields null, the unlimited limit is used. If
                    // the id is not in the definitions, the KeyNotFoundException is swallowed and
                    // the chain gets no limit step.
                    chain.Add(defs[id]?.Limits ?? new RFLimitUnlimited());
                }
                catch (KeyNotFoundException)
                {
                }
                return chain;
            }
        }
        [XmlAnyElement]
        public XmlElement[] AnyElement
        {
            // Only parameters the current chain declares are written. Yearly parameters are
            // written only when some periods are editable, and other periodicities are skipped.
            // Non-public parameters (a formula's target Z) are not written; an unsupported type
            // throws NotSupportedException.
            get
            {
                var chain = Chain;
                if (chain == null) return null;
                var list = new List<XmlElement>();
                var doc = new XmlDocument();

                foreach (RFParameter param in chain.Parameter)
                {
                    // Each element is named after its parameter, which is how the setter matches
                    // it back through ParameterConverter.FromXml.
                    XmlElement elem = doc.CreateElement(param.name);
                    if (param.periodicity == ParamPeriodicity.Permanent)
                    {
                        switch (param.paramtype)
                        {
                            case ParamType.Bool:
                                ParameterConverter.ToXml(elem, (bool)Parameter[param.name, param.paramtype]);
                                break;
                            case ParamType.String:
                                elem.InnerText = Parameter[param.name, param.paramtype].ToString();
                                break;
                            case ParamType.Double:
                                ParameterConverter.ToXml(elem, (double)Parameter[param.name, param.paramtype]);
                                break;
                            case ParamType.Cabinet:
                                ParameterConverter.ToXml(elem, (Cabinet)Parameter[param.name, param.paramtype]);
                                break;
                            // continue skips list.Add, so the element created above is discarded.
                            case ParamType.NonPublic:
                                continue;
                            default:
                                throw new NotSupportedException();
                        }
                        list.Add(elem);
                    }
                    else if (param.periodicity == ParamPeriodicity.Yearly)
                    {
                        // A yearly parameter is written as a list of per-period values, and only
                        // when at least one period is editable.
                        if (param.EditablePeriods != editable.none)
                        {
                            switch (param.paramtype)
                            {
                                case ParamType.Bool:
                                    ParameterConverter.ToXml(elem, doc, (IList<bool>)Parameter.GetList(param.name, ParamType.Bool));
                                    break;
                                case ParamType.String:
                                    ParameterConverter.ToXml(elem, doc, (IList<string>)Parameter.GetList(param.name, ParamType.String));
                                    break;
                                case ParamType.Double:
                                    ParameterConverter.ToXml(elem, doc, (IList<double>)Parameter.GetList(param.name, ParamType.Double));
                                    break;
                                case ParamType.Cabinet:
                                    ParameterConverter.ToXml(elem, doc, (IList<Cabinet>)Parameter.GetList(param.name, ParamType.Cabinet));
                                    break;
                                default:
                                    throw new NotSupportedException();
                            }
                            list.Add(elem);
                        }
                    }
                }
                return list.ToArray();
            }
            set
            {
                // Parameters are cleared first, so any parameter without an element is left at its
                // default. A null array just leaves the set empty.
                Parameter.Clear();
                if (value != null)
                {
                    // Elements are matched against the declarations of the chain built at this
                    // point from ProcessIDs and the just-cleared parameter set.
                    var chain = Chain;
                    foreach (XmlElement elem in value)
                    {
                        ParameterConverter.FromXml(Parameter, elem, chain.Parameter);
                    }
                }
            }
        }

        [XmlIgnore]
        public RFParameterSet Parameter
        {
            get
            {
                // The set is created on first access and hooked up once, so that every later
                // parameter change passes through OnPropertyChanged.
                if (m_param == null)
                {
                    m_param = new RFParameterSet();
                    m_param.PropertyChanged += m_param_PropertyChanged;
                }
                return m_param;
            }
        }

        void m_param_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged(e.PropertyName);
        }

        /// <summary>
        /// Calls must be paired: each true needs a matching false, or notifications stay suppressed
        /// for good.
        /// </summary>
        public void LockUpdate(bool lockupdate)
        {
            if (lockupdate)
                m_lockupdate++;
            else
                m_lockupdate--;
        }

        /// <summary>
        /// The lock is raised around the handler call, so any change a handler makes in turn
        /// neither clears the cache again nor raises a nested event. The finally block releases the
        /// lock even if a handler throws.
        /// </summary>
        private void OnPropertyChanged(String key)
        {
            if (m_lockupdate == 0)
            {
                try
                {
                    LockUpdate(true);
                    m_temp.Clear();
                    if (PropertyChanged != null)
                        PropertyChanged(this, new PropertyChangedEventArgs(key));
                }
                finally
                {
                    LockUpdate(false);
                }
            }
        }

        public IEnumerable<string> EWNames()
        {
            // Selects yearly parameters with no positive editable flag and keeps each name once.
            // These names go to the simulator as the extra series to report.
            return Chain.Parameter.Where(x => (x.periodicity == ParamPeriodicity.Yearly) && ((x.EditablePeriods & editable.positive) == 0)).Select(x => x.name).Distinct();
        }


        /// <summary>
        /// Default levels passed to the simulator when no levels are given.
        /// </summary>
        private static readonly double[] defaultniveaus = new[] { 0.99, 0.95 };
        void Simulate()
        {
            Simulate(defaultniveaus);
        }
        void Simulate(double[] niveau)
        {
            // SimArg takes the chain and parameter set at this moment; a new chain object is built
            // for each run.
            m_temp.Simulate(new RFTempResults.SimArg(this, niveau, EWNames().ToArray()));
        }



        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// deprecated -- shouldn't be used any more because it mixis read and write access
        /// </summary>
        [XmlIgnore]
        public RFTempResults Sim
        {
            get
            {
                // Unlike Erwartungswert, this also simulates when the state is scheduled.
                if ((m_temp.State == TempState.uncomputed) || (m_temp.State == TempState.scheduled))
                    Simulate();
                return m_temp;
            }
        }
        [XmlIgnore]
        public RFSzenarioResults TempResult
        {
            get
            {
                // Assigning through TempResult rewires the cache's FindingsChanged subscription,
                // as RFTempResults.Result shows.
                return m_temp.Result;
            }
            set
            {
                m_temp.Result = value;
            }
        }
        /// <summary>
        /// Holds the simulator, its latest findings and the count of negative periods. Setting
        /// Findings raises FindingsChanged, which RFTempResults uses to rebuild its expectation
        /// values.
        /// </summary>
        public class RFSzenarioResults
        {
            private Findings m_findings;

            public delegate void FindingsChangedDelegate();
            public event FindingsChangedDelegate FindingsChanged;

            public Findings Findings
            {
                get { return m_findings; }
                set
                {
                    m_findings = value;
                    if (FindingsChanged != null)
                        FindingsChanged();
                }
            }
            public IRFSimulate Simulator { get; set; }
            public TempState State { get; set; }
            public int NegPeriods { get; set; }
            public void Simulate(String[] EWNames, double[] niveau)
            {
                // An abort request is used up here: the state goes back to uncomputed and no
                // simulation runs.
                if (State == TempState.abort)
                {
                    State = TempState.uncomputed;
                    return;
                }
                TempState ts = TempState.uncomputed;
                IErrorHandler eh = Evdavik.Services._CentralServices.ErrorHandler(Central.Instance);
                try
                {
                    Findings findings = null;
                    // A message-only error handler is installed for the run, and the previous one
                    // is restored in the finally block.
                    Central.Instance.Set(Sole.ErrorHandler, new UserMessageOnlyErrorHandler());
                    int negper;
                    findings = Simulator.Simulate(null, niveau, EWNames, TSSetup.Definitions.Faktoren, out negper);
                    if (findings != null)
                    {
                        // NegPeriods is set before Findings because the FindingsChanged handler
                        // reads NegPeriods to size the expectation array.
                        NegPeriods = negper;
                        Findings = findings;
                        ts = TempState.computed;
                    }
                }
                catch (Exception e)
                {
                    Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(e);
                    ts = TempState.uncomputed;
                    // When this throws, the assignment to State below is skipped, so State keeps
                    // its previous value.
                    throw e;
                }
                finally
                {
                    Central.Instance.Set(Sole.ErrorHandler, eh);
                }
                // Stays uncomputed when the simulator returned null findings.
                State = ts;

            }
        }
        public interface IRFSimulate
        {
            Findings Simulate(RFTempResults.SimArg arg, double[] niveau, String[] requests, Risikofaktor[] defs, out int NegPeriods);
        }
        /// <summary>
        /// Ready is another name for computed.
        /// </summary>
        public enum TempState { uncomputed = 0, scheduled, computed, abort, Ready = computed }
        public delegate void StateChangedHandler(TempState state);

        public event StateChangedHandler StateChanged;

        /// <summary>
        /// Cache of per-year expectation values for one Risikofaktor, tied to an RFSzenarioResults
        /// through Result.
        /// </summary>
        public class RFTempResults
        {
            private IList<Double> m_Erwartungswerte { get; set; }
            private TempState m_state;

            private Risikofaktor rf;

            RFSzenarioResults m_Result;
            public RFSzenarioResults Result
            {
                get { return m_Result; }
                set
                {
                    // The old result's handler is removed so that only the current result can
                    // update this cache.
                    if (m_Result != null)
                        m_Result.FindingsChanged -= value_FindingsChanged;
                    m_Result = value;
                    if (m_Result != null)
                    {
                        m_Result.FindingsChanged += value_FindingsChanged;
                        // Findings already present are applied straight away instead of waiting
                        // for the next change.
                        if (m_Result.Findings != null)
                            value_FindingsChanged();
                    }
                }
            }
            /// <summary>
            /// Marks the cache computed, then rebuilds the array from the result's NegPeriods; the
            /// state value UpdateEW returns is ignored here.
            /// </summary>
            void value_FindingsChanged()
            {
                State = TempState.computed;
                UpdateEW(Result.NegPeriods);
            }
            public event StateChangedHandler StateChanged;
            public RFTempResults(Risikofaktor rf)
            {
                // Clear runs before rf is assigned; it sets State, which at this point has no
                // subscribers yet.
                Clear();
                this.rf = rf;
            }

            /// <summary>
            /// Mittelwert der Risikofaktoren (Mittelwert = Filler für negative Zeiten; d.h. t &lt; 0)
            /// </summary>
            public Double this[int index]
            {
                get
                {
                    // NaN stands for no value, whether nothing has been computed or the index is
                    // past the stored count.
                    if (m_Erwartungswerte == null || (m_Erwartungswerte.Count <= index))
                        return Double.NaN;
                    return m_Erwartungswerte[index];
                }
            }

            public Result this[string key, int year]
            {
                get
                {
                    // Reading this throws if Result or its Findings is null; Erwartungswert
                    // catches that.
                    return Result.Findings.Result[String.Format(@"{0}_{1}", rf.id, key), year | 0x40000000, 0x40000000];
                }
            }

            public TempState State
            {
                get { return m_state; }
                set
                {
                    m_state = value;
                    if (StateChanged != null)
                        StateChanged(value);
                }
            }


            public class SimArg
            {
                public readonly double[] niveau;

                public readonly String id;
                public readonly RFProcessChain Chain;
                public readonly RFParameterSet Parameter;
                public readonly String[] EWNames;

                public Risikofaktor Risikofaktor;

                public SimArg(Risikofaktor rf, double[] niveau, String[] EWNames)
                {
                    id = rf.id;
                    Chain = rf.Chain;
                    Parameter = rf.Parameter;
                    this.niveau = niveau;
                    this.EWNames = EWNames;
                    this.Risikofaktor = rf;
                }
            }
            /// <summary>
            /// A scheduled run becomes abort, so the next Simulate call only resets to uncomputed
            /// and does not run. In any other state the cache simply becomes uncomputed.
            /// </summary>
            public void Clear()
            {
                m_Erwartungswerte = null;
                if (State == TempState.scheduled)
                    State = TempState.abort;
                else
                    State = TempState.uncomputed;
            }


            TempState UpdateEW(int NegPeriods)
            {
                // Example: with NegPeriods = 2 the array starts at index -2, receives zeros for -2
                // and -1, then the "X" mean for year 0 onward. It stops at the first missing year
                // or at FormRFProcess.T.
                m_Erwartungswerte = Evdavik.Matrix.IndexOffsetArray<Double>.Create(-NegPeriods);
                for (int i = -NegPeriods; i < 0; i++)
                    m_Erwartungswerte.Add(0);
                for (int i = 0; i < FormRFProcess.T; ++i)
                {
                    var val = this["X", i];
                    if (val == null)
                        break;
                    m_Erwartungswerte.Add(((Summary)val).mw);
                }
                // The computed state is returned unless an abort arrived while the array was being
                // filled.
                if (State != TempState.abort)
                    return TempState.computed;
                else
                    return TempState.uncomputed;
            }
            /// <summary>
            /// Needs rf.TempResult and its Simulator set beforehand. An empty chain skips the run
            /// and leaves the state uncomputed.
            /// </summary>
            public void Simulate(SimArg arg)
            {
                if (State == TempState.abort)
                {
                    State = TempState.uncomputed;
                    return;
                }
                TempState ts = TempState.uncomputed;
                IErrorHandler eh = Evdavik.Services._CentralServices.ErrorHandler(Central.Instance);
                try
                {
                    Central.Instance.Set(Sole.ErrorHandler, new UserMessageOnlyErrorHandler());
                    if (arg.Chain.Count > 0)
                    {

                        var sim = rf.TempResult.Simulator;
                        Findings findings = null;
                        int negper;
                        findings = sim.Simulate(arg, arg.niveau, arg.EWNames, TSSetup.Definitions.Faktoren, out negper);
                        if (findings != null)
                        {
                            // Setting Findings raises FindingsChanged, which already rebuilds the
                            // array once. The UpdateEW call below then rebuilds it again with the
                            // count returned by this run.
                            rf.TempResult.Findings = findings;
                            ts = UpdateEW(negper);
                        }
                    }
                }
                catch (Exception e)
                {
                    ts = TempState.uncomputed;
                    // As in RFSzenarioResults.Simulate, throwing skips the State assignment below,
                    // and the error handler is still restored.
                    throw e;
                }
                finally
                {
                    Central.Instance.Set(Sole.ErrorHandler, eh);
                }
                State = ts;

            }
        }
    }
}
#pragma warning restore CS0108, CS1591
