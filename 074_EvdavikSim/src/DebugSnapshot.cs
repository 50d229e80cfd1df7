using System;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Sim.Debugging;

namespace Evdavik.Sim
{
    /// <summary>
    /// The debugger the program installed (null: no debugging).
    /// </summary>
    public static class Debugger
    {
        public static IDebugger MyDebugger { get; set; }
        public static bool IsDebugging => MyDebugger?.IsDebugging == true;
    }

    /// <summary>
    /// A table of watched debug items (names) stored in the simulation context under
    /// SimBase1.CtxDebugTable, so that components can add their own items.
    /// </summary>
    public class DebugTable
    {
        public DebugItemTable debugitems { get; protected set; } = new DebugItemTable();
    }

    /// <summary>
    /// Snapshot of the watched items of one thread: one row per loop, period and alternative
    /// written to the table writer of the debug session. Without a table nothing is written.
    /// </summary>
    public class DebugSnapshot : DebugTable
    {
        private readonly ITableWriter m_table;
        private readonly int m_loops;
        private readonly bool m_showConstants;
        private readonly Func<PropertyProvider, int, int, bool> m_filter;
        private DebugItemAccessTable m_access;
        private int m_loop;

        public DebugSnapshot() { }

        public DebugSnapshot(string[] watch, ITableWriter table, int loops, bool showConstants, Func<PropertyProvider, int, int, bool> filter)
        {
            debugitems = new DebugItemTable(watch ?? new string[0]);
            m_table = table;
            m_loops = loops;
            m_showConstants = showConstants;
            m_filter = filter;
        }

        /// <summary>Loops that are still written (all further loops are skipped).</summary>
        public bool Active => m_table != null && m_loop < m_loops;

        /// <summary>Accessors of the watched items; once created, no items can be added.</summary>
        public DebugItemAccessTable debugaccess => m_access ?? (m_access = new DebugItemAccessTable(debugitems, m_showConstants));

        public void Start(ActionParameter ap)
        {
            for (int i = 0; i < debugaccess.Count; i++) debugaccess[i].Start(ap);
            if (m_table == null) return;
            m_table.Open();
            m_table.WriteHeader(new object[] { "Loop", "Period", "Alternative" }.Concat(debugitems.Titles()).ToArray());
        }

        private void Write(object loop, int period, int alternative, Func<DebugItemAccess, object> value, DebugItemData appender)
        {
            if (m_table == null) return;
            var row = new object[debugaccess.Count + 3];
            row[0] = loop; row[1] = period; row[2] = alternative;
            for (int i = 0; i < debugaccess.Count; i++)
            {
                var v = value(debugaccess[i]);
                if (appender != null) appender[i] = v;
                row[i + 3] = v;
            }
            m_table.WriteContent(row);
        }

        /// <summary>Writes the formulas (descriptions) of the watched items once.</summary>
        public void DumpFormula(PropertyProvider pp, DebugItemData appender)
        {
            if (m_table == null) return;
            var row = new object[debugaccess.Count + 3];
            row[0] = "Formula";
            for (int i = 0; i < debugaccess.Count; i++) row[i + 3] = debugaccess[i].GetDescription(pp);
            m_table.WriteContent(row);
        }

        /// <summary>Writes the values a provider holds before the simulation (plan or prior periods).</summary>
        public void DumpDirect(PropertyProvider pp, int period, int alternative, DebugItemData appender)
        {
            if (pp == null || (m_filter != null && !m_filter(pp, period, alternative))) return;
            Write("Plan", period, alternative, a => a.GetValueDirect(pp), appender);
        }

        /// <summary>Writes the simulated values of the current period and alternative of a loop.</summary>
        public void DumpPeriod(ActionParameter ap)
        {
            if (!Active || (m_filter != null && !m_filter(ap.simperiod, ap.Period, ap.alternative))) return;
            Write(m_loop, ap.Period, ap.alternative, a => a.GetValue(ap), ap.debugtable);
        }

        /// <summary>Writes one value in a row of its own.</summary>
        public void DumpSingleValueSingleLine(int index, double value, int period, int alternative, DebugItemData appender)
        {
            if (!Active || index < 0) return;
            Write(m_loop, period, alternative, a => ReferenceEquals(a, debugaccess[index]) ? (object)value : null, null);
        }

        public void EndLoop()
        {
            if (!Active) return;
            m_loop++;
            m_table.NextLoop();
        }

        public void Close(SimulationContext context)
        {
            if (m_table is ITableWriterExtended ext) ext.Close(context);
            else m_table?.Close();
        }
    }

    /// <summary>
    /// Loop of the traced thread: after every period of every alternative the watched items are
    /// written to the snapshot, and every finished loop moves it to the next loop. The parameter of
    /// the traced thread is kept in DebugParam.
    /// </summary>
    public class DebugThreadLoop : ThreadLoop
    {
        protected readonly DebugSnapshot dfJA;

        public static ActionParameter DebugParam { get; private set; }
        public static void ClearDebugParam() => DebugParam = null;

        public DebugThreadLoop(int thread, ActionParameter param, ThreadTemplate template, DebugSnapshot snapshot)
            : base(thread, param, template)
        {
            dfJA = snapshot;
            DebugParam = param;
        }

        public override void SimulatePeriod()
        {
            base.SimulatePeriod();
            dfJA?.DumpPeriod(param);
        }

        public override void LoopFinish()
        {
            base.LoopFinish();
            dfJA?.EndLoop();
        }
    }
}
