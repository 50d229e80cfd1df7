/*
 * Shows instruments grouped under bold header rows in a grid, with one checkbox column per mix
 * alternative, and writes each tick straight back as one bit of the instrument's Mixe flags.
 * SetData rebuilds columns and rows and fills m_rows in step with the grid rows.
 * OnCellValueChanged maps a changed cell back through m_rows to its instrument and bit.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Aggr;

namespace teldarel.MJPlanung
{
    /// <summary>
    /// The bundle editor: one row per instrument (grouped), one check column per mix; a tick sets
    /// the instrument's mix flag. Disabled columns stay read-only.
    /// </summary>
    public class FormBuendel : UserControl
    {
        readonly DataGridView m_grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false };
        /// <summary>
        /// Parallel to the grid rows: entry r is row r's instrument, or null for group headers and
        /// non-mixable members, so both must be filled together.
        /// </summary>
        readonly List<IMixable> m_rows = new List<IMixable>();

        /// <summary>Number of the first mix column.</summary>
        public int FirstAlternative { get; set; }
        /// <summary>Number of mix columns.</summary>
        public int NumAlternatives { get; set; } = 6;
        /// <summary>Mix columns (0-based, counted from FirstAlternative) that cannot be changed.</summary>
        public int[] DisabledColumns { get; set; } = new int[0];

        public FormBuendel()
        {
            m_grid.CellValueChanged += OnCellValueChanged;
            // Checkbox cells raise CellValueChanged only after their edit is committed; committing
            // when dirty makes a tick take effect at once.
            m_grid.CurrentCellDirtyStateChanged += (s, e) => { if (m_grid.IsCurrentCellDirty) m_grid.CommitEdit(DataGridViewDataErrorContexts.Commit); };
            Controls.Add(m_grid);
        }

        public void SetData(IEnumerable<BuendelManager.InstrumentGroup> groups)
        {
            m_grid.Rows.Clear();
            m_grid.Columns.Clear();
            m_rows.Clear();
            m_grid.Columns.Add(new DataGridViewTextBoxColumn { Name = "Instrument", HeaderText = "Instrument", ReadOnly = true, Width = 220 });
            for (int i = 0; i < NumAlternatives; i++)
                m_grid.Columns.Add(new DataGridViewCheckBoxColumn { Name = "Mix" + i, HeaderText = "Mix " + (FirstAlternative + i), Width = 50, ReadOnly = DisabledColumns.Contains(i) });
            foreach (var g in groups)
            {
                int r = m_grid.Rows.Add(g.title);
                m_grid.Rows[r].ReadOnly = true;
                m_grid.Rows[r].DefaultCellStyle.Font = new System.Drawing.Font(m_grid.Font, System.Drawing.FontStyle.Bold);
                m_rows.Add(null);
                foreach (var m in g.members)
                {
                    var mx = m.member as IMixable;
                    // After the indented label, cell i shows bit FirstAlternative + i, e.g.
                    // FirstAlternative 2 and i = 1 show alternative 3; non-mixable members show
                    // all false.
                    var values = new object[] { "  " + m.label }.Concat(Enumerable.Range(0, NumAlternatives).Select(i => (object)(mx != null && mx.IsIndexInMix(FirstAlternative + i)))).ToArray();
                    r = m_grid.Rows.Add(values);
                    m_grid.Rows[r].ReadOnly = m.disabled || mx == null;
                    m_rows.Add(mx);
                }
            }
        }

        void OnCellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Column 0 is the label, and null entries are headers or non-mixable rows.
            if (e.RowIndex < 0 || e.ColumnIndex < 1 || e.RowIndex >= m_rows.Count || m_rows[e.RowIndex] == null) return;
            var mx = m_rows[e.RowIndex];
            // Column c maps to alternative FirstAlternative + c - 1, as in SetData;
            // FirstAlternative 2 and column 1 give 1 << 2 = 4.
            int bit = 1 << (FirstAlternative + e.ColumnIndex - 1);
            bool on = m_grid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value is bool b && b;
            // Sets or clears only this bit, keeping the other alternatives' bits.
            mx.Mixe = (teldarel.data.Mix)(on ? ((int)mx.Mixe | bit) : ((int)mx.Mixe & ~bit));
        }
    }
}
