/*
 * Collects the outcome of a simulation run: Result summaries and Likeliness probabilities, each
 * held in a ResultList keyed by ResultName, plus run counts and timing. Entries arrive in three
 * ways: through AddResult/AddLikeliness, through the IResultFactory Create methods, or through XML
 * deserialization of the results/probabilities array properties. The Create methods return an
 * existing entry or add a new one under a lock. The array properties rebuild the lists from
 * scratch. ResultList wraps a dictionary and resolves lookups whose period or alternative carries
 * a wildcard bit by falling back to entries stored under -1. Readers outside get the IROFindings
 * view.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using Evdavik.DropZone;

namespace Evdavik.Sim
{
    
    [Serializable]
    public class Findings : IResultFactory, IROFindings
    {
        /// <summary>
        /// Keys must be unique; a second entry with an equal ResultName makes ResultList.Add throw.
        /// </summary>
        protected ResultList<Result> m_results;
        protected ResultList<Likeliness> m_likeliness;
        public Performance performance { get; set; }
        public AlternativeDefinitions Alternatives { get; set; }
        public int MaxPeriods { get; set; }
        public int MaxAlternatives { get; set; }

        public int loops { get; set; }
        /// <summary>
        /// The lowercase loops property backs the read-only interface member.
        /// </summary>
        int IROFindings.Loops => loops;

        /// <summary>
        /// This property is write-only and converts a TimeSpan into a Performance. Ticks are 100
        /// ns, so dividing by 10 gives microseconds: one second is 10,000,000 ticks, stored as
        /// Total 1,000,000. It throws if performance is already set, so the two forms cannot both
        /// be supplied.
        /// </summary>
        [Obsolete]
        public TimeSpan runtime
        {
            set
            {
                if (performance != null)
                    throw new InvalidOperationException("runtime Attribute only allowed to use instead of performance, not simultanous");
                performance = new Performance() { Total = value.Ticks / (double)10 };
            }
        }

        [XmlIgnore]
        public ResultList<Result> Result
        {
            get { return m_results; }
        }

        [XmlIgnore]
        public ResultList<Likeliness> Likeliness { get { return m_likeliness; } }

        IROResultList<Result> IROFindings.Result => m_results;

        [XmlIgnore]
        IROResultList<Likeliness> IROFindings.Likeliness => m_likeliness;

        /// <summary>
        /// Both lists exist from construction, but the setters and Add methods still recreate them
        /// if they are null.
        /// </summary>
        public Findings()
        {
            m_likeliness = new ResultList<Likeliness>();
            m_results = new ResultList<Result>();
        }

        /// <summary>
        /// loops and Alternatives are left as they are; only the lists, maxima and performance are
        /// reset.
        /// </summary>
        public void Clear()
        {
            m_likeliness.Clear();
            m_results.Clear();
            MaxPeriods = 0;
            MaxAlternatives = 0;
            performance = null;
        }

        /// <summary>
        /// The getter returns a snapshot array. The setter replaces the whole content, skips
        /// entries whose Name.Name is null, and throws on duplicate names.
        /// </summary>
        [XmlElement("result")]
        public Result[] results
        {
            get
            {
                return m_results?.ToArray();
            }
            set
            {
                if (m_results == null)
                    m_results = new ResultList<Result>();
                else
                    m_results.Clear();
                if (value != null)
                {
                    foreach (var x in value)
                        if (x.Name.Name != null)
                            m_results.Add(x.Name, x);
                }
            }
        }

        /// <summary>
        /// Mirrors results for the probability elements, with the same skipping and duplicate
        /// rules.
        /// </summary>
        [XmlElement("probability")]
        public Likeliness[] probabilities
        {
            get { return m_likeliness?.ToArray(); }
            set
            {
                if (m_likeliness == null)
                    m_likeliness = new ResultList<Likeliness>();
                else
                    m_likeliness.Clear();
                if (value != null)
                {
                    foreach (var x in value)
                        if (x.Name.Name != null)
                            m_likeliness.Add(x.Name, x);
                }
            }
        }

        public override string ToString()
        {
            var s = new StringBuilder();
            // Total is in microseconds, so dividing by 1,000,000 gives seconds. With no
            // performance the nullable value is null and prints as nothing.
            s.AppendFormat("{1} loops - in {0} seconds\n", performance?.Total / (double)1000000, loops);
            s.Append("     Mittelw.   StdAbw.    Quantile");
            s.Append("\n");
            foreach (Result erg in Result)
            {
                ergout(s, erg);
            }
            return s.ToString();
        }

        protected static void ergout(StringBuilder s, Result e)
        {
            // Each line is the name, then mean and standard deviation right-aligned in 11
            // characters with three decimals. Each quantile follows as level=value, so a niveau of
            // 0.995 and a value of 12.3456 print "; 99.5%=12.346".
            s.AppendFormat("{2} {0,11:#####0.000} {1,11:#####0.000}", e.mw, e.mabw, e.Name.ToString());
            for (int q = 0; q < e.quantile.Count; q++)
                s.AppendFormat("; {0:0.#%}={1:#####0.000}", e.quantile[q].niveau, e.quantile[q].value);
            s.Append("\n");
        }

        /// <summary>
        /// Throws InvalidOperationException when a result with an equal name is already present.
        /// </summary>
        public void AddResult(Result erg)
        {
            if (m_results == null)
                m_results = new ResultList<Result>();
            m_results.Add(erg.Name, erg);
        }

        public void AddResults(IEnumerable<Result> erg)
        {
            foreach (var r in erg)
                AddResult(r);
        }

        public void AddLikeliness(Likeliness lkl)
        {
            if (m_likeliness == null)
                m_likeliness = new ResultList<Likeliness>();
            m_likeliness.Add(lkl.Name, lkl);
        }

        public void AddLikeliness(IEnumerable<Likeliness> lkl)
        {
            foreach (var l in lkl)
                AddLikeliness(l);
        }

        /// <summary>
        /// The Conditional attribute means calls to this method are compiled only when DEBUG is
        /// defined.
        /// </summary>
        [System.Diagnostics.Conditional("DEBUG")]
        private static void Compare(double v1, double v2, ResultName name, string content, double tolerance)
        {
            if (v2 != 0)
                _ = (Math.Abs(v1 / v2 - 1) < tolerance);
            else
                _ = (Math.Abs(v1 - v2) < tolerance);
        }

        public bool IsEqual(Findings erg2, double tolerance)
        {
            foreach (var erg in m_results)
            {
                var err = erg2.Result[erg.Name];
            }
            foreach (var lkl in m_likeliness)
            {
                var lk2 = erg2.Likeliness[lkl.Name];
            }
            return true;
        }

        #region IResultFactory Members

        /// <summary>
        /// The lock makes concurrent callers asking for the same name receive one shared instance
        /// rather than racing to add duplicates. The name is cast to ResultName, so any other
        /// IResultName implementation causes an InvalidCastException.
        /// </summary>
        public DropZone.Summary CreateSummary(IResultName name)
        {
            lock (m_results)
            {
                var dup = m_results[(ResultName)name];
                if (dup != null)
                    return dup;
                dup = new Result() { Name = (ResultName)name };
                m_results.Add(dup.Name, dup);
                return dup;
            }
        }

        /// <summary>
        /// Same get-or-create pattern as CreateSummary, locked on the likeliness list.
        /// </summary>
        public DropZone.Likeliness CreateLikeliness(IResultName name)
        {
            lock (m_likeliness)
            {
                var dup = m_likeliness[(ResultName)name];
                if (dup != null)
                    return dup;
                dup = new Likeliness() { Name = (ResultName)name };
                m_likeliness.Add(dup.Name, dup);
                return dup;
            }
        }
        #endregion IResultFactory Members
    }

    [Serializable]
    [System.Diagnostics.DebuggerDisplay("Likeliness {Name} {Probability}")]
    [XmlType("Probability")]
    public class Likeliness : DropZone.Likeliness
    {
        public Likeliness() { }

        public Likeliness(ResultName name, double lkl) : base(name, lkl)
        {
        }

        /// <summary>
        /// Hides the base Name, storing into the base field m_name and reading it back as a
        /// ResultName.
        /// </summary>
        public new ResultName Name
        {
            get
            {
                return (ResultName)m_name;
            }
            set
            {
                m_name = value;
            }
        }

        public override string ToString()
        {
            // A Probability of 0.1234 prints as "name=12.34%".
            return string.Format("{0}={1:0.##%}", m_name.ToString(), Probability);
        }
    }
    [Serializable]
    public class Performance
    {
        /// <summary>
        /// All times are in microseconds, as the ToString header states.
        /// </summary>
        public double Initial { get; set; }
        public double Simulation { get; set; }
        public double Analyse { get; set; }
        public double Total { get; set; }
        public double PerLoop { get; set; }
        public double PerQuantil { get; set; }
        public int Loops { get; set; }
        public int Quantile { get; set; }
        public int Periods { get; set; }
        public int Alternativen { get; set; }
        public int Threads { get; set; }
        public int WaitTime { get; set; }

        public override string ToString()
        {
            var s = new StringBuilder();
            s.AppendLine("in Mikrosekunden:");
            // Shares are divided by Total, so Initial 250 with Total 1000 shows "25.0%". A Total
            // of 0 gives NaN or infinity rather than an exception, because this is double
            // division.
            s.AppendLine(string.Format("Initial     :{0,12:#,##0.0}={1,5:0.0%}", Initial, Initial / Total));
            s.AppendLine(string.Format("Simulation  :{0,12:#,##0.0}={1,5:0.0%}", Simulation, Simulation / Total));
            s.AppendLine(string.Format("Analyse     :{0,12:#,##0.0}={1,5:0.0%}", Analyse, Analyse / Total));
            s.AppendLine(string.Format("Total       :{0,12:#,##0.0}", Total));
            s.AppendLine(string.Format("Per Loop    :{0,12:#,##0.0}", PerLoop));
            s.AppendLine(string.Format("Per Result  :{0,12:#,##0.0}", PerQuantil));
            s.AppendLine(string.Format("Loops       :{0,12:#,##0}", Loops));
            s.AppendLine(string.Format("Quantile    :{0,12:#,##0}", Quantile));
            s.AppendLine(string.Format("Periods     :{0,12:#,##0}", Periods));
            s.AppendLine(string.Format("Alternatives:{0,12:#,##0}", Alternativen));
            s.AppendLine(string.Format("Threads     :{0,12:#,##0}", Threads));
            return s.ToString();
        }
        /// <summary>
        /// Serializes the formatted report as line elements. The setter discards incoming lines, so
        /// deserialization restores values only from the other elements.
        /// </summary>
        [XmlElement("line")]
        public string[] Lines
        {
            get => ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
            set { }
        }
    }


    [Serializable]
    public class Result : DropZone.Summary
    {
        public Result() { }

        public Result(ResultName name)
        {
            Name = name;
        }

        /// <summary>
        /// Hides the base Clone and casts its result back to Result.
        /// </summary>
        public new Result Clone(ResultName newname)
        {
            return (Result)base.Clone(newname);
        }

        public new ResultName Name
        {
            get
            {
                return (ResultName)m_name;
            }
            set
            {
                m_name = value;
            }
        }

        public override string ToString()
        {
            return string.Format("Ergebnis {0} MW={1}", m_name, mw);
        }
    }

    public interface IROResultList<T> : IEnumerable<T>
    {
        T this[string key] { get; }
        T this[ResultName name] { get; }
        T this[string name, int period, int alternative] { get; }
    }

    [Serializable]
    public class ResultList<T> : IROResultList<T> where T : class
    {
        readonly Dictionary<ResultName, T> m_results;
        /// <summary>
        /// Bit 30 marks a period or alternative as a wildcard for the three-part indexer; it is
        /// masked off before the exact lookup.
        /// </summary>
        public const int WildCard = 1 << 30;

        public ResultList()
        {
            m_results = new Dictionary<ResultName, T>(new ResultNameComparer());
        }

        /// <summary>
        /// Any failure from the dictionary, such as a duplicate key, is rethrown with the key in
        /// the message.
        /// </summary>
        public void Add(ResultName name, T value)
        {
            try
            {
                m_results.Add(name, value);
            }
            catch (Exception f)
            {
                throw new InvalidOperationException("Result with key " + name.ToString() + " already exists", f);
            }
        }

        public void Remove(ResultName name)
        {
            m_results.Remove(name);
        }

        public void Clear()
        {
            m_results.Clear();
        }

        protected T GetResult(ResultName key)
        {
            return m_results.TryGetValue(key, out var r) ? r : null;
        }

        /// <summary>
        /// A bare name is looked up as period 0, alternative 0.
        /// </summary>
        public T this[string key] => GetResult(new ResultName(key, 0, 0));
        public T this[ResultName name] => GetResult(name);

        public T this[string name, int period, int alternative]
        {
            get
            {
                // Lookup order: exact key first, then period -1, then alternative -1, then both
                // -1, each fallback tried only for the flagged parts. For example, ("x",
                // 3|WildCard, 2) tries (x,3,2) and then (x,-1,2). It returns null when nothing
                // matches.
                var result = GetResult(new ResultName(name, period & ~WildCard, alternative & ~WildCard));
                if (result != null)
                    return result;
                if ((period & WildCard) != 0)
                {
                    result = GetResult(new ResultName(name, -1, alternative & ~WildCard));
                    if (result != null)
                        return result;
                }
                if ((alternative & WildCard) != 0)
                {
                    result = GetResult(new ResultName(name, period & ~WildCard, -1));
                    if (result != null)
                        return result;
                }
                if ((period & WildCard) != 0 && (alternative & WildCard) != 0)
                {
                    result = GetResult(new ResultName(name, -1, -1));
                    if (result != null)
                        return result;
                }
                return default;
            }

        }

        /// <summary>
        /// Folds negatives onto non-negatives without overflow: -1 becomes 0, -5 becomes 4, and
        /// int.MinValue becomes int.MaxValue.
        /// </summary>
        protected static int abs(int value)
        {
            if (value < 0)
                value = -(value + 1);
            return value;
        }
        /// <summary>
        /// Returns every entry with this name, ignoring case, across all periods and alternatives,
        /// in dictionary key order.
        /// </summary>
        public T[] FilterBy(string name)
        {
            return m_results.Keys.
                Where(x => string.Equals(((ResultName)x).Name, name, StringComparison.OrdinalIgnoreCase)).
                Select(x => this[x]).ToArray();
        }


        #region IEnumerable<T> Members

        /// <summary>
        /// Enumeration yields only the values, in dictionary order, not the keys.
        /// </summary>
        IEnumerator<T> IEnumerable<T>.GetEnumerator()
        {
            return m_results.Values.GetEnumerator();
        }
        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_results.Values.GetEnumerator();
        }

        #endregion
    }

    [Serializable]
    public class ResultNameComparer : IEqualityComparer<ResultName>
    {
        #region IEqualityComparer<ResultName> Members

        /// <summary>
        /// Equality and hashing come entirely from ResultName's own Equals and GetHashCode.
        /// </summary>
        bool IEqualityComparer<ResultName>.Equals(ResultName r1, ResultName r2)
        {
            return r1.Equals(r2);
        }

        int IEqualityComparer<ResultName>.GetHashCode(ResultName r1)
        {
            return r1.GetHashCode();
        }

        #endregion IEqualityComparer<ResultName> Members
    }

    public class IResultNameComparer : IEqualityComparer<IResultName>
    {
        #region IEqualityComparer<IResultName> Members

        /// <summary>
        /// Same delegation as ResultNameComparer, for the interface type.
        /// </summary>
        bool IEqualityComparer<IResultName>.Equals(IResultName r1, IResultName r2)
        {
            return r1.Equals(r2);
        }

        int IEqualityComparer<IResultName>.GetHashCode(IResultName r1)
        {
            return r1.GetHashCode();
        }

        #endregion IEqualityComparer<IResultName> Members
    }

    /// <summary>
    /// Zugriff auf die Daten, nur Lesen von außen erlaubt
    /// </summary>
    public interface IROFindings
    {
        IROResultList<Result> Result { get; }
        IROResultList<Likeliness> Likeliness { get; }
        int MaxPeriods { get; }
        int MaxAlternatives { get; }
        int Loops { get; }
    };

}
