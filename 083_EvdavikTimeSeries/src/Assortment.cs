/*
 * Holds an ordered, read-only set of time series paired with their definitions. Items can be read
 * by position or by ID, and both views share the same items.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Evdavik.TimeSeries.Data;

namespace Evdavik.TimeSeries
{
    public class Assortment : IReadOnlyCollection<TSWithDef>
    {
        private readonly IReadOnlyDictionary<string, TSWithDef> m_dict;
        private readonly IReadOnlyList<TSWithDef> m_defs;

        public Assortment(IEnumerable<TSWithDef> timeseries)
        {
            this.m_defs = timeseries.ToList();
            // The list keeps the input order for indexing and enumeration. ToDictionary throws
            // ArgumentException when two items share an ID, including IDs that differ only in
            // case.
            this.m_dict = this.m_defs.ToDictionary(
                x => x.ID,
                StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Pairs each Faktoren entry with the definition stored under its id. TSWithDef then checks
        /// that the two IDs match exactly.
        /// </summary>
        public Assortment(ITSDefinitions definitions) : this(
            definitions.Faktoren.Select(ts => new TSWithDef(definitions[ts.id], ts)))
        {
        }

        public TSWithDef this[string key] => this.m_dict[key];

        public TSWithDef this[int index] => this.m_defs[index];

        #region IReadOnlyCollection<TSWithDef> Members

        public int Count => this.m_defs.Count;

        public IEnumerator<TSWithDef> GetEnumerator()
        {
            return this.m_defs.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.m_defs.GetEnumerator();
        }

        #endregion
    }
}
