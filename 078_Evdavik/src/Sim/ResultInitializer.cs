/*
 * Collects the result requests of one plan, one per name, and merges repeated names: fields are
 * merged, and value sources must agree. Lock freezes the collection, after which every change
 * throws, while lookups and enumeration still work. Each ResultRequest names a result and carries
 * its ResultField, plus an optional value source that supplies it.
 */
using Evdavik.DropZone;
using Evdavik.Properties;
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Evdavik.Sim
{
    [DebuggerDisplay("ResultRequest {Name}")]
    public class ResultRequest:IRequest
    {
        public string Name { get; }
        /// <summary>
        /// Set only by the constructor that takes a name and a group; the other constructors leave
        /// it null.
        /// </summary>
        public string Group { get; }
        public ResultField Field { get; }
        public IValueSource<double> Source { get; set; }
        public ResultRequest(string name)
        {
            Name = name;
            Field = new ResultField();
        }
        public ResultRequest(string name,string group)
        {
            Name = name;
            Group = group;
            Field = new ResultField();
        }
        public ResultRequest(string name, int period, int alternative)
        {
            Name = name;
            // These two constructors tag the field with a ResultName for a period and alternative;
            // the first two constructors leave the field untagged.
            Field = new ResultField(new ResultName(name, period, alternative));
        }

        public ResultRequest(string name, ICompetence competence)
        {
            Name = name;
            Field = new ResultField(new ResultName(name, competence.period, competence.alternative));
        }

        public override string ToString()
        {
            // Prints the name, the field and the source type name, ending in ";(null)" when no
            // source is set.
            return string.Format("{0}=>{1};({2})",Name,Field,Source?.GetType().Name??"null");
        }
    }

    /// <summary>
    /// Die Ergebnisinitialisierung für einen Plan
    /// </summary>
    [DebuggerDisplay("ResultInitializer {Competence}")]
    public class ResultInitializer: IRequestInitializer
    {
        protected readonly Dictionary<string,ResultRequest> m_table;
        bool m_locked;
        public ICompetence Competence { get; }
        public ResultInitializer(int period, int alternative)
        {
            // Names compare ordinally, ignoring case, so "Cost" and "COST" are the same request.
            m_table = new Dictionary<string, ResultRequest>(StringComparer.OrdinalIgnoreCase);
            Competence = new Competence(period,alternative);
        }

        public void Lock()
        {
            m_locked = true;
        }

        void LockCheck()
        {
            if(m_locked)
                throw new InvalidOperationException("ResultInitializer is already locked (transformed to a ResultTechnique)");
        }
        
        public void RemoveResult(string name)
        {
            LockCheck();
            m_table.Remove(name);
        }

        public void AddResult(ResultRequest r)
        {
            LockCheck();

            ResultRequest prev;

            // The request already in the table stays and absorbs the new one. Its field merges the
            // new field, and it takes the new source if it had none, keeps it if it is the same
            // object, or throws if the sources differ. The new request object itself is not
            // stored.
            if(m_table.TryGetValue(r.Name,out prev))
            {
                prev.Field.Merge(r.Field);
                if (r.Source != null)
                {
                    if (prev.Source == null)
                        prev.Source = r.Source;
                    else if (prev.Source != r.Source)
                        throw new InvalidOperationException("Merging ResultRequests with different value sources for "+r.Name);
                }
            }
            else
                m_table[r.Name] = r;
        }

        public void AddRange(IEnumerable<ResultRequest> requests)
        {
            // The lock is also checked once up front, so a locked initializer throws even for an
            // empty sequence.
            LockCheck();
            foreach(var i in requests)
                AddResult(i);
        }

        public void AddResult(string name, ICompetence competence)
        {
            LockCheck();
            AddResult(new ResultRequest(name, competence));
        }

        public IEnumerable<ResultRequest> Requests { get { return m_table.Values; } }
        IEnumerable<IRequest> IRequestInitializer.Requests { get { return m_table.Values; } }

        public ResultRequest this[string name]
        {
            get
            {
                ResultRequest result;

                // A missing name yields null rather than an exception.
                if (!m_table.TryGetValue(name, out result))
                    return null;
                return result;
            }
        }

        IRequest IRequestInitializer.this[string name] { get { return this[name]; } }
    }
}
