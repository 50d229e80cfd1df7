/*
 * Wraps a fixed array of history accessors, binds them all to one template, and finds them by
 * typed index or by name.
 */
using System;
using System.CodeDom.Compiler;

namespace Evdavik.Sim
{
    public class HistoryList
    {
        public IHistory[] m_history;
        public HistoryList(IHistory[] history)
        {
            m_history = history;
        }

        public int Length { get { return m_history.Length; } }
        public void InitializeFromTemplate(Evdavik.Properties.IReadonlyTemplate t)
        {
            foreach (IHistory c in m_history)
                c.InitializeFromTemplate(t);
        }

        /// <summary>
        /// Indices come from PrepareHistoryList.RegisterHistory. CreateHistory builds the array in
        /// registration order, so an index points at the accessor for the same item.
        /// </summary>
        public IHistory this[Int<IHistory> index] { get { return m_history[index.Index]; } }

        public IHistory this[string name]
        {
            get
            {
                // A linear, case-insensitive scan: the first matching name wins, and null means
                // not found.
                for (int a = 0; a < m_history.Length; a++)
                    if (string.Equals(name, m_history[a].name, StringComparison.OrdinalIgnoreCase))
                        return m_history[a];

                return null;
            }
        }

        public void Dump(IndentedTextWriter writer)
        {
            writer.Indent++;
            
            if (m_history.Length == 0)
            {
                writer.WriteLine("Leer");
            }
            writer.Indent--;
        }
    }
}
