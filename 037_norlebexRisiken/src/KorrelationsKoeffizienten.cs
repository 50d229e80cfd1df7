/*
 * Shows a correlation matrix as an editable lower triangle in a grid and writes each accepted
 * entry back into a KorrelationData object. Assigning Korrelationen rebuilds the grid from the
 * matrix labels, copies the stored coefficients in and refreshes the red non-invertible warning.
 * CellParsing turns typed text into a double, and CellEndEdit then stores it into the matrix and
 * rechecks invertibility. Display texts are replaced on culture change.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Basics;
using Evdavik.Services;

namespace norlebex.Risiken
{
    public class KorrelationsKoeffizienten : System.Windows.Forms.UserControl, ICultureChanged
    {
        /// <summary>
        /// The matrix being edited; null until Korrelationen is assigned. The setter, the edit
        /// handler and the warning label all read it.
        /// </summary>
        KorrelationData m_matrix;

        #region Component Designer generated code

        // UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        // NOTE: The following procedure is required by the Component Designer
        // It can be modified using the Component Designer.
        // Do not modify it using the code editor.
        public GroupBox Korrelationsbox;
        private IContainer components;
        private DataGridView dataGridView1;
        internal Label Help2;
        internal Label Help1;
        private Label Invertible;
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            Korrelationsbox = new GroupBox();
            this.Invertible = new System.Windows.Forms.Label();
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            Help2 = new Label();
            Help1 = new Label();
            Korrelationsbox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            base.SuspendLayout();
            // 
            // Korrelationsbox
            // 
            Korrelationsbox.Anchor = ((AnchorStyles)AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            Korrelationsbox.BackColor = Color.Transparent;
            Korrelationsbox.Controls.Add(this.Invertible);
            Korrelationsbox.Controls.Add(this.dataGridView1);
            Korrelationsbox.Controls.Add(Help2);
            Korrelationsbox.Controls.Add(Help1);
            Korrelationsbox.Location = new Point(0, 3);
            Korrelationsbox.Name = "Korrelationsbox";
            Korrelationsbox.Size = new Size(679, 261);
            Korrelationsbox.TabIndex = 6;
            Korrelationsbox.TabStop = false;
            Korrelationsbox.Text = "Korrelationskoeffizienten";
            // 
            // Invertible
            // 
            this.Invertible.AutoSize = true;
            this.Invertible.ForeColor = System.Drawing.Color.Red;
            this.Invertible.Location = new System.Drawing.Point(312, 36);
            this.Invertible.Name = "Invertible";
            this.Invertible.Size = new System.Drawing.Size(0, 13);
            this.Invertible.TabIndex = 52;
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.AllowUserToResizeRows = false;
            this.dataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Location = new System.Drawing.Point(18, 63);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.RowHeadersVisible = false;
            this.dataGridView1.Size = new System.Drawing.Size(639, 188);
            this.dataGridView1.TabIndex = 51;
            this.dataGridView1.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView1_CellValidated); // after the cell holds the typed value (Mono raises CellValidated before it sets it)
            // 
            // Help2
            // 
            Help2.AutoSize = true;
            Help2.Location = new System.Drawing.Point(14, 36);
            Help2.Name = "Help2";
            Help2.Size = new Size(226, 13);
            Help2.TabIndex = 31;
            Help2.Text = "0 = keine Korrelation;   1 = perfekte Korrelation";
            // 
            // Help1
            // 
            Help1.AutoSize = true;
            Help1.Location = new System.Drawing.Point(14, 20);
            Help1.Name = "Help1";
            Help1.Size = new Size(263, 13);
            Help1.TabIndex = 30;
            Help1.Text = "Geben Sie die Korrelation im Bereich von -1 bis +1 ein.";
            // 
            // KorrelationsKoeffizienten
            // 
            System.Windows.Forms.AutoScaleMode autoScaleMode1 = System.Windows.Forms.AutoScaleMode.Font;
            SizeF autoScaleDimensions1 = new SizeF(6F, 13F);
            this.AutoScaleMode = autoScaleMode1;
            this.AutoScaleDimensions = autoScaleDimensions1;
            base.Controls.Add(this.Korrelationsbox);
            base.Name = "KorrelationsKoeffizienten";
            base.Size = new System.Drawing.Size(683, 267);
            Korrelationsbox.ResumeLayout(false);
            Korrelationsbox.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            base.ResumeLayout(false);
        }

        #endregion


        public KorrelationsKoeffizienten()
        {
            InitializeComponent();
            ResourceCulture.Handle(this);

            dataGridView1.DataError += new DataGridViewDataErrorEventHandler(dataGridView1_DataError);
            dataGridView1.CellParsing += new DataGridViewCellParsingEventHandler(dataGridView1_CellParsing);
        }

        void dataGridView1_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            // Column 0 holds the row labels, so only data columns are parsed.
            if (e.ColumnIndex > 0 && !dataGridView1.IsDisposed)
            {
                double d;
                // A number outside -1 to +1 keeps the cell's previous value: typing 1.5 over 0.3
                // leaves 0.3, while 0.7 is stored as a double.
                if (Double.TryParse(e.Value.ToString(), out d))
                    if (d >= -1.0 && d <= 1.0)
                        e.Value = d;
                    else
                        e.Value = dataGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;

                // Marking parsing as applied stops the grid from running its own conversion over
                // e.Value.
                e.ParsingApplied = true;
            }
        }

        void dataGridView1_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Only parsing errors are changed, and they are marked not to cancel. Having a handler
            // at all keeps the grid's default error dialog from showing.
            if (e.Context.HasFlag(DataGridViewDataErrorContexts.Parsing))
                e.Cancel = false;
        }

        public void OnCultureChanged()
        {
            ILocalizeString l = Evdavik.Central.Instance.Translator();

            Korrelationsbox.Text = l["RF.Korrelation"];
            Help1.Text = l["JA.Help1"];
            Help2.Text = l["JA.Help2"];
        }

        /// <summary>
        /// Hidden from the designer so it is never written into designer code.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public KorrelationData Korrelationen
        {
            get
            {
                return m_matrix;
            }
            set
            {
                m_matrix = value;
                // Setup reads value.Label, so the assigned value must not be null.
                Setup(value.Label);
                // Matrix row i maps to grid row i-1 and matrix column j to grid column j+1,
                // filling only the strict lower triangle. For example, m_matrix[2,0] goes to grid
                // row 1, column 1.
                for (int i = 1; i < m_matrix.Count; i++)
                    for (int j = 0; j < i; j++)
                        dataGridView1.Rows[i - 1].Cells[j + 1].Value = m_matrix[i, j];
                UpdateInvertable();
            }
        }

        private void dataGridView1_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                // Read-only cells and the label column are skipped. The setter's index shift is
                // reversed, so grid row 0, column 1 writes m_matrix[1,0].
                if (e.ColumnIndex > 0 && !dataGridView1.IsDisposed && !dataGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly)
                {
                    double d = (double)dataGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
                    m_matrix[e.RowIndex + 1, e.ColumnIndex - 1] = d;
                    UpdateInvertable();
                }
            }
            catch (Exception ex)
            {
                // Any exception from the cast or the matrix write is reported here instead of
                // escaping the event.
                Evdavik.Central.Instance.ErrorHandler().ReportError(ex);
            }
        }

        /// <summary>
        /// Rebuilds the grid from scratch. With n labels it makes a frozen label column, headers
        /// for labels 0 to n-2, and rows for labels 1 to n-1. With labels A, B, C the rows are B
        /// and C; row B has column A editable and column B read-only.
        /// </summary>
        void Setup(string[] label)
        {
            dataGridView1.CancelEdit(); // a refused entry still in its editor (Mono's grid clears under it and loses its cells)
            dataGridView1.Columns.Clear();
            dataGridView1.Rows.Clear();
            DataGridViewTextBoxColumn c = new DataGridViewTextBoxColumn();
            c.Frozen = true;
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            c.SortMode = DataGridViewColumnSortMode.NotSortable;
            dataGridView1.Columns.Add(c);
            for (int i = 0; i < label.Length - 1; i++)
            {
                c = new DataGridViewTextBoxColumn();
                c.HeaderText = label[i];
                c.SortMode = DataGridViewColumnSortMode.NotSortable;
                dataGridView1.Columns.Add(c);
            }

            for (int i = 1; i < label.Length; i++)
            {
                DataGridViewRow r = new DataGridViewRow();

                DataGridViewTextBoxCell t = new DataGridViewTextBoxCell();
                t.Value = label[i];
                t.Style.BackColor = Color.LightGray;
                r.Cells.Add(t);

                for (int j = 1; j < label.Length; j++)
                {
                    t = new DataGridViewTextBoxCell();
                    r.Cells.Add(t);
                    // Cells above the diagonal are read-only and dark grey, which keeps edits to
                    // the lower triangle.
                    if (j > i)
                    {
                        t.ReadOnly = true;
                        t.Style.BackColor = Color.DarkGray;
                    }
                    else
                    {
                        // Editable cells take doubles, which CellParsing supplies and the edit
                        // handler casts back.
                        t.ValueType = typeof(double);
                        t.Style.Alignment = DataGridViewContentAlignment.MiddleRight;
                    }
                }

                dataGridView1.Rows.Add(r);
            }
            ResumeLayout();
        }

        void UpdateInvertable()
        {
            // The empty string hides the auto-sized label once the matrix is invertible or absent.
            Invertible.Text = m_matrix != null && m_matrix.NonInvertible ? "Matrix nicht invertierbar" : string.Empty;
        }
    }
}
