/*
 * Collects the rows built for one TableLayoutPanel in the order they are added and exposes them
 * through Lines. Each line places itself in the panel in its own constructor, so Add only records
 * it.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace norlebex.Risiken.Schwankungen
{
    internal class TableSetup
    {
        private TableLayoutPanel m_panel;
        private List<BasicLine> m_lines = new List<BasicLine>();

        public TableSetup(TableLayoutPanel panel)
        {
            m_panel = panel;
        }

        public IEnumerable<BasicLine> Lines => m_lines;

        public void Add(BasicLine line)
        {
            m_lines.Add(line);
        }

        public void Dump()
        {
            for (int i = 0; i < m_panel.RowCount; i++)
            {
                for (int j = 0; j < m_panel.ColumnCount; j++)
                {
                }
            }
        }
    }
}
