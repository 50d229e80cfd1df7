/*
 * Stores a symmetric table of doubles keyed by pairs of string ids, keeping only entries that
 * differ from DefaultValue. Each Wert puts its two ids in order when built, so [a, b] and [b, a]
 * reach the same entry, and WertComparer matches ids regardless of case. korrelationen exposes the
 * entries as a Wert array for XML serialization, and its setter reloads them through the indexer.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Xml.Serialization;

namespace Evdavik.Matrix {
    public class SparseMatrix {
        protected readonly Dictionary<Wert, Double> m_werte = new Dictionary<Wert, Double>(new WertComparer());
        private Double defaultValue;

        public Double DefaultValue {
            get { return defaultValue; }
            set {
                // Entries equal to the new default are dropped before it changes: with {a-b: 0.5,
                // a-c: 0.3}, setting 0.5 removes a-b, whose reads still return 0.5.
                foreach(var we in m_werte.Where(x => x.Value == value).ToList())
                    m_werte.Remove(we.Key);
                defaultValue = value;
            }
        }
        [XmlIgnore]
        public Double this[String id1, String id2] {
            get {   Double res;
                return m_werte.TryGetValue(new Wert(id1, id2), out res) ? res : this.DefaultValue; }
            set {   var  we = new Wert(id1, id2);
                if (id1 == null | id2 == null)
                    throw new InvalidOperationException("SparseMatrix-Item id1 or id2 empty");

                // Assigning the default or NaN deletes the entry, so a later read returns
                // DefaultValue rather than NaN.
                if (value == DefaultValue | Double.IsNaN(value)) {
                    if (m_werte.ContainsKey(we))
                        m_werte.Remove(we);
                    }
                else
                    m_werte[we] = value;
            } }

        public Boolean HasElement(String id1, String id2) {
            return m_werte.ContainsKey(new Wert(id1, id2));
            }

        [XmlElement]
        public Wert[] korrelationen {
            set {
                // Loading goes through the indexer, so pairs are reordered, default and NaN values
                // dropped and items with a null id skipped.
                m_werte.Clear();
                if (value != null)
                    foreach (var we in value) {
                        if (we.col1 !=null & we.col2 != null)
                            this[we.col1, we.col2] = we.__content__;
                        }
                }
            get { return m_werte.Select(x => new Wert(x.Key.col1, x.Key.col2) {__content__=x.Value}).ToArray(); } }

        public void Clear() { m_werte.Clear(); }

        public IEnumerable<String> UsedColumns
        {   get
            {   foreach (var key in m_werte.Keys)
                {   yield return key.col1;
                    // Both ids of each key are yielded, so an id used in several pairs appears
                    // several times.
                    yield return key.col2;
                    }
                }
        }

        /// <summary>
        /// col1 is the id that sorts first case-insensitively, not necessarily the first argument
        /// given to the indexer.
        /// </summary>
        public IEnumerable<String> UsedColumns1
        {   get
            {   foreach (var key in m_werte.Keys)
                {   yield return key.col1;
                    }
                }
        }

        public IEnumerable<String> UsedColumns2
        {   get
            {   foreach (var key in m_werte.Keys)
                {   yield return key.col2;
                    }
                }
        }

        [DebuggerDisplay("[{col1}-{col2}]={__content__}")]
        public struct Wert {
            [XmlAttribute("id1")]
            public String col1;
            [XmlAttribute("id2")]
            public String col2;
            [XmlAttribute("value")]
            public Double __content__;

            /// <summary>
            /// Ids are stored in case-insensitive ordinal order so the pair is symmetric; ties are
            /// left to the comparer.
            /// </summary>
            public Wert(String id1, String id2) : this() {
                if (String.Compare(id1, id2, StringComparison.OrdinalIgnoreCase) <=0) {
                    col1 = id1;
                    col2 = id2;
                }
                else {
                    col1 = id2;
                    col2 = id1;
                }
                }
            }

        public class WertComparer : IEqualityComparer<Wert>, IComparer<Wert> {
            public Int32 Compare(Wert rf1, Wert rf2) {
                // Ordering is case-insensitive like the constructor's, so keys differing only in
                // case compare equal here.
                Int32 name_vers = String.Compare(rf1.col1, rf2.col1, StringComparison.OrdinalIgnoreCase);
                if (name_vers == 0)
                    name_vers = String.Compare(rf1.col2, rf2.col2, StringComparison.OrdinalIgnoreCase);
                return name_vers;
                }

            Int32 IEqualityComparer<Wert>.GetHashCode(Wert rf) {
                // Hash ignores case as the case-insensitive Equals does, whatever the culture.
                return StringComparer.OrdinalIgnoreCase.GetHashCode(rf.col1 + rf.col2);
                }

            Boolean IEqualityComparer<Wert>.Equals(Wert x, Wert y) {
                return Compare(x, y) == 0;
                }
            }
        }
}
