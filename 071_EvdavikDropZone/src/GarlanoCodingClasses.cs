/*
 * Measures time spent in named sections. Each ProfileSection adds the DateTime.Now ticks between
 * Start and Stop to a running total and counts the calls. Profiler keeps the sections by name,
 * ignoring case, behind a shared Default instance. CreateSection must run for a name before
 * StartSection or EndSection, since those look the name up directly, and calls to these Profiler
 * methods are dropped from builds that do not define PROFILE.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System;
using Evdavik.Numerics;
using Evdavik;

namespace Evdavik.DropZone
{
    public class ProfileSection {
        protected long ticks;
        protected long calls;

        protected long m_start;

        public ProfileSection() { ticks = 0; calls = 0; }

        public void Add(long tick){ ticks += tick; calls++; }
        /// <summary>
        /// Ticks are 100 ns units, so 10,000 accumulated ticks show as 1 ms.
        /// </summary>
        public override string ToString() { return String.Format("{0:N} calls {1:#,##0} ms", calls, new TimeSpan(ticks).TotalMilliseconds); }
        public void Start() {m_start = DateTime.Now.Ticks;}
        public void Stop() { Add(DateTime.Now.Ticks - m_start); m_start = 0; }
        public void Stop(long ticks) { Add(ticks - m_start); m_start = 0; }
        public void Clear() {ticks = 0;calls = 0; }

    }

    public class Profiler
    {
        static Profiler m_instance = new Profiler();
        public static Profiler Default
        {
            get
            {
                return m_instance;
            }
        }
        

        private readonly Dictionary<string, ProfileSection> h;
        public Dictionary<string, ProfileSection> Sections { get { return h; } }

        public Profiler()
        {
            h = new Dictionary<string, ProfileSection>(StringComparer.InvariantCultureIgnoreCase);


        }
        [Conditional("PROFILE")]
        public void CreateSection(string name)
        {
            if (!h.ContainsKey(name))
                h.Add(name, new ProfileSection());
        }

        [Conditional("PROFILE")]
        public void StartSection(string name)
        {
            h[name].Start();
        }

        [Conditional("PROFILE")]
        public void EndSection(string name)
        {
            // The clock is read before the lookup, so the lookup's own time is not counted.
            long ticks = DateTime.Now.Ticks;
            h[name].Stop(ticks);
        }

        [Conditional("PROFILE")]
        public void ChangeSection(string end, string start)
        {
        }


        [Conditional("PROFILE")]
        public void Dump()
        {
            foreach (KeyValuePair<string, ProfileSection> item in h)
            {
            }

        }

        [Conditional("PROFILE")]
        public void Clear()
        {
            // Resets the totals but keeps every section registered.
            foreach (ProfileSection item in h.Values)
            {
                item.Clear();
            }

        }
    }
}
