using System;
using System.Windows.Forms;

namespace norlebex.Holding
{
    /// <summary>
    /// Import page of the holding node: the list of affiliate documents (file and weight in the
    /// group sum) kept in <see cref="HoldingData"/>; "Hinzufügen" picks affiliate files.
    /// </summary>
    public class AffiliateImport : UserControl
    {
        readonly DataGridView m_grid = new DataGridView { Dock = DockStyle.Fill, AutoGenerateColumns = false, AllowUserToAddRows = false };
        readonly Button m_add = new Button { Text = "Hinzufügen", Dock = DockStyle.Bottom };
        HoldingData m_data;

        public AffiliateImport()
        {
            m_grid.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = "Filename", HeaderText = "Datei", AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill });
            m_grid.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = "Multiplier", HeaderText = "Faktor" });
            m_add.Click += (s, e) => AddFiles();
            Controls.Add(m_grid);
            Controls.Add(m_add);
        }

        public HoldingData HoldingData
        {
            get { return m_data; }
            set { m_data = value; m_grid.DataSource = value?.affiliates; }
        }

        /// <summary>Adds one affiliate per chosen file (weight 1).</summary>
        public void AddFiles(params string[] files)
        {
            if (m_data == null) return;
            if (files.Length == 0)
                using (var dlg = new OpenFileDialog { Multiselect = true })
                    if (dlg.ShowDialog(this) == DialogResult.OK) files = dlg.FileNames;
            foreach (var f in files)
            {
                // a file that is no document is reported, not added (the pages read every subsidiary)
                try { HoldingData.LoadAffiliate(f); }
                catch (Exception ex) { Evdavik.Services._CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(ex); continue; }
                var item = m_data.affiliates.AddNew();
                item.Filename = f;
            }
        }
    }
}
