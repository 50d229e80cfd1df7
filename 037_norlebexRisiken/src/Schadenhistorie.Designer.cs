namespace norlebex.Risiken
{
    partial class Schadenhistorie
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.Enddatum = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Schadensnummer = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Beschreibung = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Ursache = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Ort = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Drittschaden = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.Closed = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.Erfahrung = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.Experience = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.StatisticsTable = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.datumColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.bezeichnungColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.bruttoColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.nettoColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.risikoColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.versicherungColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.commentColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Attachments = new Evdavik.Elements.Table.AttachmentColumn();
            this.schadensereignisBindingSource = new System.Windows.Forms.BindingSource(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            this.tableLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.schadensereignisBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridView1
            // 
            this.dataGridView1.AutoGenerateColumns = false;
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.datumColumn,
            this.Enddatum,
            this.Schadensnummer,
            this.bezeichnungColumn,
            this.Beschreibung,
            this.Ursache,
            this.Ort,
            this.Drittschaden,
            this.Closed,
            this.Erfahrung,
            this.Experience,
            this.bruttoColumn,
            this.nettoColumn,
            this.risikoColumn,
            this.versicherungColumn,
            this.commentColumn,
            this.Attachments});
            this.dataGridView1.DataSource = this.schadensereignisBindingSource;
            this.dataGridView1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridView1.Location = new System.Drawing.Point(3, 3);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.Size = new System.Drawing.Size(1344, 346);
            this.dataGridView1.TabIndex = 0;
            this.dataGridView1.CellParsing += new System.Windows.Forms.DataGridViewCellParsingEventHandler(this.dataGridView1_CellParsing);
            this.dataGridView1.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView1_CellValidated);
            this.dataGridView1.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dataGridView1_DataError);
            this.dataGridView1.DefaultValuesNeeded += new System.Windows.Forms.DataGridViewRowEventHandler(this.dataGridView1_DefaultValuesNeeded);
            // 
            // Enddatum
            // 
            this.Enddatum.DataPropertyName = "Enddatum";
            this.Enddatum.HeaderText = "Enddatum";
            this.Enddatum.Name = "Enddatum";
            // 
            // Schadensnummer
            // 
            this.Schadensnummer.DataPropertyName = "Schadensnr";
            this.Schadensnummer.HeaderText = "Schaden-Nummer";
            this.Schadensnummer.Name = "Schadensnummer";
            // 
            // Beschreibung
            // 
            this.Beschreibung.DataPropertyName = "Beschreibung";
            this.Beschreibung.HeaderText = "Beschreibung";
            this.Beschreibung.Name = "Beschreibung";
            // 
            // Ursache
            // 
            this.Ursache.DataPropertyName = "Ursache";
            this.Ursache.HeaderText = "Ursache";
            this.Ursache.Name = "Ursache";
            // 
            // Ort
            // 
            this.Ort.DataPropertyName = "Ort";
            this.Ort.HeaderText = "Ort";
            this.Ort.Name = "Ort";
            // 
            // Drittschaden
            // 
            this.Drittschaden.DataPropertyName = "Drittschaden";
            this.Drittschaden.HeaderText = "Drittschaden";
            this.Drittschaden.Name = "Drittschaden";
            // 
            // Closed
            // 
            this.Closed.DataPropertyName = "Closed";
            this.Closed.HeaderText = "Geschlossen";
            this.Closed.Name = "Closed";
            // 
            // Erfahrung
            // 
            this.Erfahrung.DataPropertyName = "Erfahrung";
            this.Erfahrung.HeaderText = "Erfahrung";
            this.Erfahrung.Name = "Erfahrung";
            // 
            // Experience
            // 
            this.Experience.DataPropertyName = "Experience";
            this.Experience.HeaderText = "Experience";
            this.Experience.Name = "Experience";
            // 
            // StatisticsTable
            // 
            this.StatisticsTable.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.StatisticsTable.AutoSize = true;
            this.StatisticsTable.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.StatisticsTable.ColumnCount = 3;
            this.StatisticsTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.StatisticsTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.StatisticsTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22F));
            this.StatisticsTable.Location = new System.Drawing.Point(3, 355);
            this.StatisticsTable.Name = "StatisticsTable";
            this.StatisticsTable.RowCount = 2;
            this.StatisticsTable.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.StatisticsTable.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.StatisticsTable.Size = new System.Drawing.Size(1344, 0);
            this.StatisticsTable.TabIndex = 0;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 1;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.Controls.Add(this.dataGridView1, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.StatisticsTable, 0, 1);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 2;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.Size = new System.Drawing.Size(1350, 358);
            this.tableLayoutPanel2.TabIndex = 1;
            // 
            // datumColumn
            // 
            this.datumColumn.DataPropertyName = "Datum";
            this.datumColumn.HeaderText = "Datum";
            this.datumColumn.Name = "datumColumn";
            // 
            // bezeichnungColumn
            // 
            this.bezeichnungColumn.DataPropertyName = "Bezeichnung";
            this.bezeichnungColumn.HeaderText = "Bezeichnung";
            this.bezeichnungColumn.Name = "bezeichnungColumn";
            // 
            // bruttoColumn
            // 
            this.bruttoColumn.DataPropertyName = "Brutto";
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.bruttoColumn.DefaultCellStyle = dataGridViewCellStyle1;
            this.bruttoColumn.HeaderText = "Bruttoschaden";
            this.bruttoColumn.Name = "bruttoColumn";
            // 
            // nettoColumn
            // 
            this.nettoColumn.DataPropertyName = "Netto";
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.nettoColumn.DefaultCellStyle = dataGridViewCellStyle2;
            this.nettoColumn.HeaderText = "Nettoschaden";
            this.nettoColumn.Name = "nettoColumn";
            // 
            // risikoColumn
            // 
            this.risikoColumn.DataPropertyName = "Risiko";
            this.risikoColumn.HeaderText = "Risiko";
            this.risikoColumn.Name = "risikoColumn";
            this.risikoColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.risikoColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // versicherungColumn
            // 
            this.versicherungColumn.DataPropertyName = "Versicherung";
            this.versicherungColumn.HeaderText = "Versicherung";
            this.versicherungColumn.Name = "versicherungColumn";
            this.versicherungColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.versicherungColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // commentColumn
            // 
            this.commentColumn.DataPropertyName = "Comment";
            this.commentColumn.HeaderText = "Kommentar";
            this.commentColumn.Name = "commentColumn";
            // 
            // Attachments
            // 
            this.Attachments.DataPropertyName = "Attachments";
            this.Attachments.HeaderText = "Attachment";
            this.Attachments.Name = "Attachments";
            this.Attachments.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.Attachments.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // schadensereignisBindingSource
            // 
            this.schadensereignisBindingSource.DataSource = typeof(teldarel.data.Schadensereignis);
            // 
            // Schadenhistorie
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel2);
            this.Name = "Schadenhistorie";
            this.Size = new System.Drawing.Size(1350, 358);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.schadensereignisBindingSource)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.DataGridView dataGridView1;
        private System.Windows.Forms.BindingSource schadensereignisBindingSource;
        private System.Windows.Forms.TableLayoutPanel StatisticsTable;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.DataGridViewTextBoxColumn datumColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn Enddatum;
        private System.Windows.Forms.DataGridViewTextBoxColumn Schadensnummer;
        private System.Windows.Forms.DataGridViewTextBoxColumn bezeichnungColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn Beschreibung;
        private System.Windows.Forms.DataGridViewTextBoxColumn Ursache;
        private System.Windows.Forms.DataGridViewTextBoxColumn Ort;
        private System.Windows.Forms.DataGridViewCheckBoxColumn Drittschaden;
        private System.Windows.Forms.DataGridViewCheckBoxColumn Closed;
        private System.Windows.Forms.DataGridViewCheckBoxColumn Erfahrung;
        private System.Windows.Forms.DataGridViewTextBoxColumn Experience;
        private System.Windows.Forms.DataGridViewTextBoxColumn bruttoColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn nettoColumn;
        private System.Windows.Forms.DataGridViewComboBoxColumn risikoColumn;
        private System.Windows.Forms.DataGridViewComboBoxColumn versicherungColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn commentColumn;
        private Evdavik.Elements.Table.AttachmentColumn Attachments;
    }
}
