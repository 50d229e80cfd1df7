namespace norlebex.StraPos.forms
{
    partial class Risikoidentifikation
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        internal System.Windows.Forms.ComboBox Bedeutung;
        internal System.Windows.Forms.TextBox Beschreibung;
        internal System.Windows.Forms.DateTimePicker Datum;
        internal System.Windows.Forms.TrackBar Ist;
        internal System.Windows.Forms.Label Kategorie;
        private System.Windows.Forms.Label Label1;
        private System.Windows.Forms.Label Label2;
        private System.Windows.Forms.Label Label3;
        private System.Windows.Forms.Label Label4;
        private System.Windows.Forms.Label Label5;
        private System.Windows.Forms.Label Label6;
        private System.Windows.Forms.Label Label7;
        private System.Windows.Forms.Label Label8;
        private System.Windows.Forms.Label Label9;
        internal System.Windows.Forms.ComboBox Owner;
        internal System.Windows.Forms.TextBox Pol1;
        internal System.Windows.Forms.TextBox Pol2;
        internal System.Windows.Forms.TrackBar Soll;
        internal System.Windows.Forms.TextBox Titel;
        internal System.Windows.Forms.TextBox Zielsetzung;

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
            Label1 = new System.Windows.Forms.Label();
            Label2 = new System.Windows.Forms.Label();
            Label4 = new System.Windows.Forms.Label();
            Kategorie = new System.Windows.Forms.Label();
            Titel = new System.Windows.Forms.TextBox();
            Label6 = new System.Windows.Forms.Label();
            Datum = new System.Windows.Forms.DateTimePicker();
            Label9 = new System.Windows.Forms.Label();
            Beschreibung = new System.Windows.Forms.TextBox();
            Label8 = new System.Windows.Forms.Label();
            Label7 = new System.Windows.Forms.Label();
            Ist = new System.Windows.Forms.TrackBar();
            Soll = new System.Windows.Forms.TrackBar();
            Label5 = new System.Windows.Forms.Label();
            Bedeutung = new System.Windows.Forms.ComboBox();
            Zielsetzung = new System.Windows.Forms.TextBox();
            Label3 = new System.Windows.Forms.Label();
            Owner = new System.Windows.Forms.ComboBox();
            Pol1 = new System.Windows.Forms.TextBox();
            Pol2 = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)Ist).BeginInit();
            ((System.ComponentModel.ISupportInitialize)Soll).BeginInit();
            SuspendLayout();
            // 
            // Label1
            // 
            Label1.BackColor = System.Drawing.Color.FromArgb(185, 233, 220);
            Label1.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            Label1.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Label1.Location = new System.Drawing.Point(16, 45);
            Label1.Name = "Label1";
            Label1.Size = new System.Drawing.Size(152, 20);
            Label1.TabIndex = 5;
            Label1.Text = "Strategiefeld";
            Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label2
            // 
            Label2.BackColor = System.Drawing.Color.FromArgb(185, 233, 220);
            Label2.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            Label2.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Label2.Location = new System.Drawing.Point(16, 77);
            Label2.Name = "Label2";
            Label2.Size = new System.Drawing.Size(152, 20);
            Label2.TabIndex = 7;
            Label2.Text = "Bezeichnung";
            Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label4
            // 
            Label4.BackColor = System.Drawing.Color.FromArgb(185, 233, 220);
            Label4.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            Label4.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Label4.Location = new System.Drawing.Point(16, 132);
            Label4.Name = "Label4";
            Label4.Size = new System.Drawing.Size(152, 20);
            Label4.TabIndex = 8;
            Label4.Text = "Verantwortlicher";
            Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Kategorie
            // 
            Kategorie.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Kategorie.BackColor = System.Drawing.Color.FromArgb(233, 251, 246);
            Kategorie.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            Kategorie.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Kategorie.Location = new System.Drawing.Point(184, 45);
            Kategorie.Name = "Kategorie";
            Kategorie.Size = new System.Drawing.Size(223, 23);
            Kategorie.TabIndex = 9;
            Kategorie.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Titel
            // 
            Titel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Titel.Location = new System.Drawing.Point(184, 77);
            Titel.Name = "Titel";
            Titel.Size = new System.Drawing.Size(223, 20);
            Titel.TabIndex = 11;
            // 
            // Label6
            // 
            Label6.BackColor = System.Drawing.Color.FromArgb(185, 233, 220);
            Label6.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            Label6.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Label6.Location = new System.Drawing.Point(16, 194);
            Label6.Name = "Label6";
            Label6.Size = new System.Drawing.Size(152, 20);
            Label6.TabIndex = 13;
            Label6.Text = "Erfassungsdatum";
            Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Datum
            // 
            Datum.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Datum.Location = new System.Drawing.Point(184, 194);
            Datum.Name = "Datum";
            Datum.Size = new System.Drawing.Size(223, 20);
            Datum.TabIndex = 15;
            // 
            // Label9
            // 
            Label9.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Label9.BackColor = System.Drawing.Color.FromArgb(185, 233, 220);
            Label9.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            Label9.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Label9.Location = new System.Drawing.Point(16, 287);
            Label9.Name = "Label9";
            Label9.Size = new System.Drawing.Size(399, 20);
            Label9.TabIndex = 15;
            Label9.Text = "Beschreibung / Wechselwirkungen";
            Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Beschreibung
            // 
            Beschreibung.AcceptsReturn = true;
            Beschreibung.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Beschreibung.Location = new System.Drawing.Point(16, 317);
            Beschreibung.Multiline = true;
            Beschreibung.Name = "Beschreibung";
            Beschreibung.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            Beschreibung.Size = new System.Drawing.Size(399, 123);
            Beschreibung.TabIndex = 24;
            // 
            // Label8
            // 
            Label8.BackColor = System.Drawing.Color.FromArgb(185, 233, 220);
            Label8.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold);
            Label8.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Label8.Location = new System.Drawing.Point(16, 255);
            Label8.Name = "Label8";
            Label8.Size = new System.Drawing.Size(40, 23);
            Label8.TabIndex = 25;
            Label8.Text = "Ist";
            Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label7
            // 
            Label7.BackColor = System.Drawing.Color.FromArgb(185, 233, 220);
            Label7.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold);
            Label7.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Label7.Location = new System.Drawing.Point(16, 224);
            Label7.Name = "Label7";
            Label7.Size = new System.Drawing.Size(40, 23);
            Label7.TabIndex = 24;
            Label7.Text = "Soll";
            Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Ist
            // 
            Ist.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Ist.AutoSize = false;
            Ist.BackColor = System.Drawing.Color.FromArgb(233, 251, 246);
            Ist.LargeChange = 1;
            Ist.Location = new System.Drawing.Point(184, 250);
            Ist.Maximum = 6;
            Ist.Name = "Ist";
            Ist.Size = new System.Drawing.Size(125, 31);
            Ist.TabIndex = 23;
            // 
            // Soll
            // 
            Soll.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Soll.AutoSize = false;
            Soll.BackColor = System.Drawing.Color.FromArgb(233, 251, 246);
            Soll.LargeChange = 1;
            Soll.Location = new System.Drawing.Point(184, 220);
            Soll.Maximum = 6;
            Soll.Name = "Soll";
            Soll.Size = new System.Drawing.Size(125, 31);
            Soll.TabIndex = 22;
            Soll.TickStyle = System.Windows.Forms.TickStyle.TopLeft;
            // 
            // Label5
            // 
            Label5.BackColor = System.Drawing.Color.FromArgb(185, 233, 220);
            Label5.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            Label5.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Label5.Location = new System.Drawing.Point(17, 162);
            Label5.Name = "Label5";
            Label5.Size = new System.Drawing.Size(152, 20);
            Label5.TabIndex = 26;
            Label5.Text = "Bedeutung";
            Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Bedeutung
            // 
            Bedeutung.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Bedeutung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            Bedeutung.Items.AddRange(new object[] { "unwichtig", "wichtig", "sehr wichtig" });
            Bedeutung.Location = new System.Drawing.Point(184, 163);
            Bedeutung.Name = "Bedeutung";
            Bedeutung.Size = new System.Drawing.Size(224, 21);
            Bedeutung.TabIndex = 14;
            // 
            // Zielsetzung
            // 
            Zielsetzung.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Zielsetzung.Location = new System.Drawing.Point(184, 104);
            Zielsetzung.Name = "Zielsetzung";
            Zielsetzung.Size = new System.Drawing.Size(223, 20);
            Zielsetzung.TabIndex = 12;
            // 
            // Label3
            // 
            Label3.BackColor = System.Drawing.Color.FromArgb(185, 233, 220);
            Label3.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            Label3.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Label3.Location = new System.Drawing.Point(16, 104);
            Label3.Name = "Label3";
            Label3.Size = new System.Drawing.Size(152, 20);
            Label3.TabIndex = 30;
            Label3.Text = "Zielsetzung";
            Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Owner
            // 
            Owner.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Owner.Location = new System.Drawing.Point(184, 134);
            Owner.Name = "Owner";
            Owner.Size = new System.Drawing.Size(224, 21);
            Owner.TabIndex = 31;
            // 
            // Pol1
            // 
            Pol1.Location = new System.Drawing.Point(65, 241);
            Pol1.Name = "Pol1";
            Pol1.Size = new System.Drawing.Size(114, 20);
            Pol1.TabIndex = 32;
            Pol1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // Pol2
            // 
            Pol2.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            Pol2.Location = new System.Drawing.Point(315, 242);
            Pol2.Name = "Pol2";
            Pol2.Size = new System.Drawing.Size(114, 20);
            Pol2.TabIndex = 33;
            // 
            // Risikoidentifikation
            // 
            AutoScroll = true;
            Controls.Add(Pol2);
            Controls.Add(Pol1);
            Controls.Add(Owner);
            Controls.Add(Zielsetzung);
            Controls.Add(Label3);
            Controls.Add(Bedeutung);
            Controls.Add(Label5);
            Controls.Add(Label8);
            Controls.Add(Label7);
            Controls.Add(Ist);
            Controls.Add(Soll);
            Controls.Add(Beschreibung);
            Controls.Add(Label9);
            Controls.Add(Datum);
            Controls.Add(Label6);
            Controls.Add(Titel);
            Controls.Add(Kategorie);
            Controls.Add(Label4);
            Controls.Add(Label2);
            Controls.Add(Label1);
            Name = "Risikoidentifikation";
            Size = new System.Drawing.Size(431, 450);
            ((System.ComponentModel.ISupportInitialize)Ist).EndInit();
            ((System.ComponentModel.ISupportInitialize)Soll).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion
    }
}
