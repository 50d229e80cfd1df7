/*
 * Declares the definition lookup twice, as an interface and as an abstract class. RFSysDefinitions
 * implements both over a fixed sequence: a list keeps the input order for All, and a
 * case-insensitive dictionary keyed by ID serves the indexer and Contains.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.TimeSeries.Data
{
    public interface ITSDefinitions
    {
        IEnumerable<ITSDef> All { get; }
        Risikofaktor[] Faktoren { get; }

        ITSDef this[string rfid] { get; }
    }
    public abstract class _RFDefinitions
    {
        public abstract IEnumerable<ITSDef> All { get; }
        public abstract Risikofaktor[] Faktoren { get; }

        public abstract ITSDef this[string rfid] { get; }
        public abstract bool Contains(string rfid);
    }

    public class RFSysDefinitions : _RFDefinitions, ITSDefinitions
    {
        private List<ITSDef> m_list;
        private Dictionary<string, ITSDef> m_dict;

        public RFSysDefinitions(IEnumerable<ITSDef> sysdefined)
        {
            m_list = sysdefined.ToList();
            // ToDictionary throws on a null ID or a duplicate ID, including IDs that differ only
            // in case, such as "Eq" and "EQ".
            m_dict = m_list.ToDictionary(x => x.ID, StringComparer.OrdinalIgnoreCase);
        }

        public override IEnumerable<ITSDef> All => m_list;
        public override Risikofaktor[] Faktoren => Array.Empty<Risikofaktor>();

        /// <summary>
        /// An unknown ID throws KeyNotFoundException, so check Contains first when the ID may be
        /// absent.
        /// </summary>
        public override ITSDef this[string rfid] => m_dict[rfid];
        public override bool Contains(string rfid) => m_dict.ContainsKey(rfid);
    }
}
