/*
 * Collects the outcome of a simulation run: named summary results and named probabilities, each in
 * a ResultList keyed by ResultName, plus loop count, limits and timing. Producers obtain entries
 * through CreateSummary and CreateLikeliness, which create an entry on its first request. The
 * array properties results and probabilities carry the data through XML serialization.
 * ResultsToXml and XmlToResults write and read a compact form that stores results with equal
 * values only once. The Likeliness entry type reads and writes its own XML.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Diagnostics;
using System.Text;
using Evdavik.DropZone;

namespace Evdavik.Sim
{
    [Serializable ]
    public class Findings : IResultFactory,IROFindings
    {
        protected ResultList<Result> m_results = null;
        protected ResultList<Likeliness> m_likeliness = null;
        public Performance performance { get; set; }
        public AlternativeDefinitions Alternatives { get; set; }
        public int MaxPeriods { get; set; }
        public int MaxAlternatives { get; set; } 
        public int loops { get; set; }

        int IROFindings.Loops { get => loops;  }

        [Obsolete]
        public TimeSpan runtime{
            set
            {
                // This setter works only while performance is still unset; it throws if
                // performance already exists.
                if (performance != null)
                    throw new System.InvalidOperationException ("runtime Attribute only allowed to use instead of performance, not simultanous");
                // TimeSpan ticks are 100 ns, so dividing by 10 stores microseconds, which ToString
                // converts to seconds by dividing by 1e6.
                performance=new Performance() { Total = value.Ticks / 10.0 };
            }
        }

        [System.Xml.Serialization.XmlIgnore ]
        public ResultList<Result> Result { get => m_results; }
        [System.Xml.Serialization.XmlIgnore]
        public ResultList<Likeliness> Likeliness { get => m_likeliness; }
        IROResultList<Result> IROFindings.Result => m_results;
        [System.Xml.Serialization.XmlIgnore]
        IROResultList<Likeliness> IROFindings.Likeliness => m_likeliness;

        public Findings ()
        {
			m_likeliness = new ResultList<Likeliness>();
            m_results = new ResultList<Result>();
        }

        public void Clear()
        {
            // Empties both lists and resets the limits and timing; loops is left as it was.
            m_likeliness.Clear();
            m_results.Clear();
            MaxPeriods = 0;
            MaxAlternatives = 0;
            performance = null;
        }

        [System.Xml.Serialization.XmlElement("result")]
        public Result [] results{
            get => m_results?.ToArray ();
            set
            {
                // Rebuilds the list from the serialized array: it creates or clears the list,
                // ignores a null array and drops every entry whose name string is null.
                if (m_results == null)
                    m_results = new ResultList<Result>();
                else
                    m_results.Clear();
                if (value != null)
                    foreach (Result r in value)
                        if (r.Name.Name != null)
                            m_results.Add(r.Name, r);
            }
        }

        [System.Xml.Serialization.XmlElement("probability")]
        public Likeliness[] probabilities
        {
            get => m_likeliness?.ToArray();
            set
            {
                // Rebuilds the probability list the same way the results setter rebuilds the
                // results.
                if (m_likeliness == null)
                    m_likeliness = new ResultList<Likeliness>();
                else
                    m_likeliness.Clear();
                if (value != null)
                    foreach (Likeliness r in value)
                        if (r.Name.Name != null)
                            m_likeliness.Add(r.Name, r);
            }
        }

        public override string ToString()
        { 
            StringBuilder o = new StringBuilder();
            // When performance is null, the seconds field prints empty, because a null format
            // argument renders as an empty string.
            o.AppendFormat("{1} loops - in {0} seconds\n", performance?.Total / 1e6, loops);
            o.Append("     Mittelw.   StdAbw.    Quantile");
            o.Append("\n");
            foreach (Result erg in Result)
                ergout(o, erg);

            return ( o.ToString());
        }

        protected static void ergout(StringBuilder s, Result e)
        {
            // Each line holds the name, then mw and mabw right-aligned in 11-character columns
            // with three decimals, then one "; level=value" pair per quantile.
            s.AppendFormat("{2} {0,11:#####0.000} {1,11:#####0.000}", e.mw, e.mabw, e.Name.ToString());
            for (int i = 0; i < e.quantile.Count; i++)
            {
                // The level prints as a percentage with at most one decimal, so 0.95 shows as 95%
                // and 0.995 as 99.5%.
                s.AppendFormat("; {0:0.#%}={1:#####0.000}", e.quantile[i].niveau, e.quantile[i].value);
            }
            s.Append("\n");
        }

        public void AddResult(Result erg)
        {
            if (m_results == null)
                m_results = new ResultList<Result>();
            // Creates the list if it is null, then adds the result under its own name.
            m_results.Add(erg.Name, erg);
        }
        public void AddResults(IEnumerable<Result> erg)
        {
            foreach (Result e in erg)
                AddResult(e);
        }

        public void AddLikeliness(Likeliness lkl)
        {
            if (m_likeliness == null)
                m_likeliness = new ResultList<Likeliness>();
			m_likeliness.Add(lkl.Name, lkl);
        }

        public void AddLikeliness(IEnumerable<Likeliness> lkl)
        {
            foreach (Likeliness e in lkl)
                AddLikeliness(e);
        }


        [Conditional ("Debug")]
        private static void Compare(double v1, double v2, ResultName name, string content, double tolerance)
        {
            if (v2!=0)
            {
                double test = Math.Abs(v1 / v2 - 1);
            }
            else
            {
                double test = Math.Abs(v1 - v2);
            }
        }
        public bool IsEqual(Findings erg2, double tolerance)
        {
            foreach (Result e in m_results)
            {
                Result R2 = erg2.Result[e.Name];
            }
            foreach (Likeliness l in m_likeliness)
            {
                Likeliness L2 = erg2.Likeliness[l.Name];
            }
            return (true);
        }

        #region XMl Memberengenschaften

        public Summary CreateSummary(IResultName name)
        {
            // The lookup and the insert run under one lock on m_results, so two callers of this
            // method with the same name get the same Result rather than both adding one.
            lock (m_results)
            {
                // A null from the indexer means the name is absent, which selects creating a new
                // entry over returning the existing one.
                Result erg = m_results[(ResultName)name];
                if (erg != null)
                    return (erg);

                erg = new Result() { Name=(ResultName)name };
                m_results.Add(erg.Name, erg);
                return (erg);
            }
        }

        public DropZone.Likeliness CreateLikeliness(IResultName name)
        {
            // Works like CreateSummary, with the lock on m_likeliness, and returns the entry
            // through its DropZone base type.
            lock (m_likeliness)
            {
                Likeliness erg = m_likeliness[(ResultName)name];
                if (erg != null)
                    return (erg);

                erg = new Likeliness() { Name=(ResultName)name };
                m_likeliness.Add(erg.Name, erg);
                return (erg);
            }
        }
        public void ResultsToXml(System.Xml.XmlElement doc)
        {
            if (m_results == null)
                return;
            SummaryValueComparer doppelcheck = new SummaryValueComparer();

            List<EqualResult> eqg = new List<EqualResult>();
            int nGroup = 0;
            // Results that SummaryValueComparer treats as equal fall into one group, and groups
            // are numbered from 0 in the order they appear.
            foreach (IGrouping<Result, Result> group in m_results.GroupBy(x => x, doppelcheck))
            {
                eqg.AddRange(group.Select(x => new EqualResult()
                {
                    Group = nGroup,
                    Member = x.Name,
                    Result = x
                }));
                nGroup++;
            }

            // Sorting by name fixes the output order. In each group, the first member in that
            // order is written in full and kept in resGroup, and each later member is written with
            // a reference to it. Example: A and C equal and B different give groups {A,C}=0 and
            // {B}=1, so A and B are written in full and C refers to A.
            eqg.Sort((x, y) => x.Member.CompareTo(y.Member));
            Result[] resGroup = new Result[nGroup];
            for (int i = 0; i < eqg.Count; i++)
            {
                System.Xml.XmlElement subr = doc.OwnerDocument.CreateElement("result");
                if (resGroup[eqg[i].Group] != null)
                    eqg[i].Result.WriteXml(subr, resGroup[eqg[i].Group]);
                else
                {
                    eqg[i].Result.WriteXml(subr);
                    resGroup[eqg[i].Group] = eqg[i].Result;
                }
                doc.AppendChild(subr);
            }
        }

        /// <summary>
        /// Reads elements in document order and adds them to the existing list without clearing it.
        /// An element with an EqualTo child is rebuilt by cloning an already-read result under its
        /// own name, so the result it refers to must come earlier, as ResultsToXml ensures. A
        /// missing reference throws.
        /// </summary>
        public void XmlToResults(System.Xml.XmlElement doc)
        {
            foreach (System.Xml.XmlElement subr in doc.SelectNodes("result"))
            {
                System.Xml.XmlNode equalto = subr.SelectSingleNode("EqualTo");
                if (equalto != null)
                {
                    ResultName name = subr.ToResultName();
                    ResultName equtoname = equalto.ToResultName();
                    Result src = m_results[equtoname];
                    if (src == null)
                        throw new System.InvalidOperationException(string.Format("invalid file, Equal To {0} reference not found", equtoname));
                    Result copy = src.Clone(name);
                    this.m_results.Add(copy.Name, copy);
                }
                else
                {
                    Result newr = new Result(subr);
                    this.m_results.Add(newr.Name, newr);
                }
            }
        }
        #endregion
    }

    [Serializable ]
    [DebuggerDisplay("Likeliness {Name} {probability}")]
    [System.Xml.Serialization.XmlType("Probability")]
    public class Likeliness:DropZone.Likeliness
    {
        public Likeliness()
        {
        }
        public Likeliness(ResultName name, double lkl):
            base(name, lkl)
        {
        }

        /// <summary>
        /// Takes the probability from the p attribute when it is present and from the element text
        /// otherwise, parsed with the invariant culture; a value that does not parse yields null
        /// instead of an entry.
        /// </summary>
        public static Likeliness Create(System.Xml.XmlNode xv)
        {
            Likeliness r = new Likeliness();
            r.Name = xv.ToResultName();
            System.Xml.XmlAttribute p = xv.Attributes["p"];
            if (p != null)
            {
                if (double.TryParse(p.Value, System.Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, out r.Probability))
                    return (r);
            }
            else
            {
                if (double.TryParse(xv.InnerText, System.Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, out r.Probability))
					return (r);
            }
            return (null);
        }

        public void WriteXml(System.Xml.XmlElement elem)
        {
            // Writes p with the invariant culture, so the decimal separator does not depend on the
            // current culture.
            System.Xml.XmlElement subr = XmlReadHelper.AddElement(elem, "probability");
            subr.SetAttribute("p", Probability.ToString(System.Globalization.NumberFormatInfo.InvariantInfo));
            Result.WriteName(subr, Name);
        }

        public ResultName Name
        {
            get { return ((ResultName)m_name); }
            set { m_name = value; }
        }
        public override string ToString()
        {
            // Prints the probability as a percentage with up to two decimals; for example, 0.125
            // gives name=12.5%.
            return (string.Format("{0}={1:0.##%}", ((ResultName)m_name).ToString(), Probability));
        }
    }

}
