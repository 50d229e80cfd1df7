/*
 * Wraps a sequence of property providers as a read-only yearly snapshot series. Yearly turns each
 * provider, in input order, into a nested Snapshot stamped with the date the caller's selector
 * returns. The series then hands those snapshots out by index. Each Snapshot answers value, object
 * and type lookups by key by forwarding them to its provider.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Framework.Snapshot;
using Evdavik.Properties;

namespace SimBuisnessLayer
{
    /// <summary>
    /// Yearly statements (PropertyProviders such as the Ist/Plan Jahresabschlüsse) as the snapshot
    /// series the findings and histogram views read (DocEnvironment.istjahre / planungen).
    /// </summary>
    public class ProviderSnapshots : IReadonlySnapshots
    {
        readonly IReadonlySnapshot[] m_items;

        /// <summary>
        /// A null sequence gives an empty series. ToArray runs the date selector once per item,
        /// right away, not when the snapshots are read.
        /// </summary>
        public static ProviderSnapshots Yearly<T>(IEnumerable<T> items, Func<T, DateTime> date) where T : PropertyProvider =>
            new ProviderSnapshots((items ?? Enumerable.Empty<T>()).Select(x => (IReadonlySnapshot)new Snapshot(x, date(x))).ToArray());

        ProviderSnapshots(IReadonlySnapshot[] items) { m_items = items; }

        /// <summary>
        /// The start is the first item's stamp, so it means the series start only if the caller
        /// passes the items in date order. An empty series reports DateTime.MinValue.
        /// </summary>
        public DateTime TimeStampStart => m_items.Length > 0 ? m_items[0].TimeStamp : DateTime.MinValue;
        public MonthlyTimeSpan Periodicity => MonthlyTimeSpan.Year;
        public int Length => m_items.Length;
        public IReadonlySnapshot this[int index] => m_items[index];
        public IReadOnlyCollection<IReadonlySnapshot> Items => m_items;

        class Snapshot : IReadonlySnapshot
        {
            readonly PropertyProvider m_provider;
            public Snapshot(PropertyProvider provider, DateTime date) { m_provider = provider; TimeStamp = date; }
            public double this[string key] => m_provider[key];
            public object GetObject(string key) => m_provider.GetObject(key);
            /// <summary>
            /// A direct cast, not a conversion, so a mismatched T throws InvalidCastException; a
            /// boxed int read as double fails, for example.
            /// </summary>
            public T GetValue<T>(string key) => (T)GetObject(key);
            public DateTime TimeStamp { get; }
            public MonthlyTimeSpan Periodicity => MonthlyTimeSpan.Year;
            /// <summary>
            /// Null when GetTemplate returns null for the key, and then HasMember is false for
            /// every T.
            /// </summary>
            public Type GetMemberType(string key) => m_provider.Template.GetTemplate(key)?.DataType;
            public bool HasMember<T>(string key) => GetMemberType(key) == typeof(T);
        }
    }
}
