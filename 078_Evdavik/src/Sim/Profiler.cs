/*
 * Measures wall-clock time per named section. A ProfileSection adds up elapsed DateTime ticks and
 * counts calls between Start and Stop, and Profiler keeps its sections by name, ignoring case.
 * Profiler's methods carry Conditional("PROFILE"), so calls to them are left out unless PROFILE is
 * defined where they are called.
 */
using System;
using System.Linq;
using System.Diagnostics;
using Evdavik.Algebra.Collections;
using Evdavik.Collections;

namespace Evdavik.Sim
{
    public class ProfileSection
    {
        protected long ticks;
        protected long calls;
        protected long m_start;
        public ProfileSection()
        {
            ticks = 0L;
            calls = 0L;
        }

        public void Add(long tick)
        {
            ticks += tick;
            calls++;
        }

        public override string ToString()
        {
            // The ticks are converted through TimeSpan and shown with at most two decimals.
            return String.Format("{0:N} calls {1:0.##} seconds", calls, new TimeSpan(ticks).TotalSeconds);
        }

        public void Start()
        {
            m_start = DateTime.Now.Ticks;
        }

        public void Stop()
        {
            // Each Stop counts one call. A Start at tick 10,000,000 and a Stop at 35,000,000 add
            // 25,000,000 ticks, which is 2.5 seconds.
            Add(DateTime.Now.Ticks - m_start);
            m_start = 0;
        }

        public void Clear()
        {
            ticks = 0;
            calls = 0;
        }

        public long Ticks { get { return ticks; } }
    }

    public class Profiler
    {
        protected readonly AutoDictionary<String, ProfileSection> sections;
        public Profiler()
        {
            // The factory given to AutoDictionary builds an empty ProfileSection, and names
            // compare ordinally, ignoring case.
            sections = new AutoDictionary<string, ProfileSection>(x => new ProfileSection(),
                                                                  StringComparer.OrdinalIgnoreCase);
        }
        [Conditional("PROFILE")]
        [Obsolete]
        public void CreateSection(string name)
        {
            if (!sections.ContainsKey(name))
                sections.Add(name, new ProfileSection());
        }

        [Conditional("PROFILE")]
        public void StartSection(string name)
        {
            sections[name].Start();
        }

        [Conditional("PROFILE")]
        public void EndSection(String name)
        {
            sections[name].Stop();
        }

        /// <summary>
        /// Ende einer Methode und Start einer anderen
        /// </summary>
        /// <example>
        ///    ProfileDump.Profiler.ChangeSection("Regulation.Apply","Regulation.Condition");
        /// </example>
        [Conditional("PROFILE")]
        public void ChangeSection(string end, string start)
        {
        }

        [Conditional("PROFILE")]
        public void Dump()
        {
            // Sections are visited from the most to the least accumulated ticks.
            foreach (var kv in sections.OrderByDescending(x => x.Value.Ticks))
            {
            }
        }

        [Conditional("PROFILE")]
        public void Clear()
        {
            // Clears the counts but keeps every section registered.
            foreach (ProfileSection section in sections.Values)
            {
                section.Clear();
            }
        }
    }
}
