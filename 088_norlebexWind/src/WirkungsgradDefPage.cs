/*
 * A WinForms page that lists a wind park's efficiency definitions in an editable grid.
 * InitializeComponent builds the grid and its binding source first. The constructor then gives the
 * Geltungsbereich combo column its fixed label table and points the binding source at the park's
 * positions list. Each row's scope value is shown through that table.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.BaseData;
using norlebex.Risikofaktor;

namespace norlebex.Wind {
    /// <summary>
    /// Eine Übersichtsliste aller Wirkungsgradfaktoren
    /// </summary>
    public class WirkungsgradDefPage : UserControl {
        #region Member
        private Windpark m_park;
        private IContainer components;
        private DataGridView dataGridView1;
        private BindingSource kostenstrukturBindingSource;
        private DataGridViewComboBoxColumn dataGridViewComboBoxColumn1;
        private DataGridViewTextBoxColumn Label;
        private DataGridViewComboBoxColumn Scope;
        private DataGridViewTextBoxColumn defaultValidFromDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn defaultValidToDataGridViewTextBoxColumn;
        #endregion
        #region Konstructor

        /// <summary>
        /// Pairs a Scope value with its display text. The Scope column finds these by the property
        /// names "scope" and "Label", so renaming either breaks the combo binding.
        /// </summary>
        private struct ScopeData {
            public Scope scope { get; set; }
            public string Label { get; set; }
        }

        /// <summary>
        /// The undefined entry has an empty label, so rows with an undefined scope show a blank
        /// cell.
        /// </summary>
        private static ScopeData[] slist = new ScopeData[] {
            new ScopeData {scope = norlebex.Wind.Scope.undefined, Label =  string.Empty},
            new ScopeData {scope = norlebex.Wind.Scope.park, Label =  "alle Cluster im Park"},
            new ScopeData {scope = norlebex.Wind.Scope.szenario, Label =  "alle Cluster im Szenario"},
            new ScopeData {scope = norlebex.Wind.Scope.cluster, Label =   "pro Cluster"}
        };

        public WirkungsgradDefPage(IFormOptions form, Windpark park, Faktoreninventar fi) {
            InitializeComponent();
            m_park = park;
            Text = "Wirkungsgrade";



            Scope.DataSource = slist;
            Scope.DisplayMember="Label";
            Scope.ValueMember = "scope";

            fi.CurrentSzenario.EnsureCreation(RFSetup.CurrentDefinitions.All);
            // This replaces the design-time type source with the park's live list. Columns bind to
            // its items through their DataPropertyName.
            kostenstrukturBindingSource.DataSource = m_park.wirkungsgradstruktur.positionen;
        }
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) { components.Dispose(); }
            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            components = new Container();
            dataGridView1 = new DataGridView();
            kostenstrukturBindingSource = new BindingSource(components);
            dataGridViewComboBoxColumn1 = new DataGridViewComboBoxColumn();
            Label = new DataGridViewTextBoxColumn();
            this.Scope = new DataGridViewComboBoxColumn();
            defaultValidFromDataGridViewTextBoxColumn = new DataGridViewTextBoxColumn();
            defaultValidToDataGridViewTextBoxColumn = new DataGridViewTextBoxColumn();
            ((ISupportInitialize)dataGridView1).BeginInit();
            ((ISupportInitialize)kostenstrukturBindingSource).BeginInit();
            SuspendLayout();
            // 
            // dataGridView1
            // 
            dataGridView1.AutoGenerateColumns = false;
            dataGridView1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridView1.Columns.AddRange(new DataGridViewColumn[] { Label, this.Scope, defaultValidFromDataGridViewTextBoxColumn, defaultValidToDataGridViewTextBoxColumn });
            dataGridView1.DataSource = kostenstrukturBindingSource;
            dataGridView1.Dock = DockStyle.Fill;
            dataGridView1.Location = new Point(0, 0);
            dataGridView1.Name = "dataGridView1";
            dataGridView1.Size = new Size(476, 210);
            dataGridView1.TabIndex = 0;
            // 
            // kostenstrukturBindingSource
            // 
            kostenstrukturBindingSource.DataSource = typeof(WirkungsgradDef);
            // 
            // dataGridViewComboBoxColumn1
            // 
            dataGridViewComboBoxColumn1.DataPropertyName = "scope";
            dataGridViewComboBoxColumn1.HeaderText = "Geltungsbereich";
            dataGridViewComboBoxColumn1.Name = "dataGridViewComboBoxColumn1";
            dataGridViewComboBoxColumn1.Resizable = DataGridViewTriState.True;
            dataGridViewComboBoxColumn1.Width = 120;
            // 
            // Label
            // 
            Label.DataPropertyName = "Label";
            Label.HeaderText = "Faktor";
            Label.Name = "Label";
            Label.Width = 200;
            // 
            // Scope
            // 
            this.Scope.DataPropertyName = "scope";
            this.Scope.DisplayStyleForCurrentCellOnly = true;
            this.Scope.HeaderText = "Geltungsbereich";
            this.Scope.Name = "Scope";
            this.Scope.Resizable = DataGridViewTriState.True;
            this.Scope.Width = 120;
            // 
            // defaultValidFromDataGridViewTextBoxColumn
            // 
            defaultValidFromDataGridViewTextBoxColumn.DataPropertyName = "DefaultValidFrom";
            defaultValidFromDataGridViewTextBoxColumn.HeaderText = "Standard gültig ab";
            defaultValidFromDataGridViewTextBoxColumn.Name = "defaultValidFromDataGridViewTextBoxColumn";
            // 
            // defaultValidToDataGridViewTextBoxColumn
            // 
            defaultValidToDataGridViewTextBoxColumn.DataPropertyName = "DefaultValidTo";
            defaultValidToDataGridViewTextBoxColumn.HeaderText = "Standard gültig bis";
            defaultValidToDataGridViewTextBoxColumn.Name = "defaultValidToDataGridViewTextBoxColumn";
            // 
            // WirkungsgradDefPage
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(dataGridView1);
            Name = "WirkungsgradDefPage";
            Size = new Size(476, 210);
            ((ISupportInitialize)dataGridView1).EndInit();
            ((ISupportInitialize)kostenstrukturBindingSource).EndInit();
            ResumeLayout(false);
        }
        #endregion
    }
}
