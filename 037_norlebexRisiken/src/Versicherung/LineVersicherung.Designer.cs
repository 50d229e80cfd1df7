namespace norlebex.Risiken.Versicherung
{
    partial class LineVersicherung
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LineVersicherung));
            this.GroupBox1 = new System.Windows.Forms.GroupBox();
            this.boxRisiken = new System.Windows.Forms.GroupBox();
            this.Praemie = new Evdavik.BaseCtrl.DoubleBox();
            this.versicherungBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.Hoechstentschaedigung = new Evdavik.BaseCtrl.DoubleBox();
            this.Selbstbehalt = new Evdavik.BaseCtrl.DoubleBox();
            this.Deckungssumme = new Evdavik.BaseCtrl.DoubleBox();
            this.Ende = new System.Windows.Forms.DateTimePicker();
            this.cur4 = new System.Windows.Forms.Label();
            this.Begin = new System.Windows.Forms.DateTimePicker();
            this.cur3 = new System.Windows.Forms.Label();
            this.cur2 = new System.Windows.Forms.Label();
            this.cur1 = new System.Windows.Forms.Label();
            this.LEnde = new System.Windows.Forms.Label();
            this.LBegin = new System.Windows.Forms.Label();
            this.LPraemie = new System.Windows.Forms.Label();
            this.LNr = new System.Windows.Forms.Label();
            this.LMax = new System.Windows.Forms.Label();
            this.LSelbstbehalt = new System.Windows.Forms.Label();
            this.LDeckung = new System.Windows.Forms.Label();
            this.LCompany = new System.Windows.Forms.Label();
            this.LPolice = new System.Windows.Forms.Label();
            this.LRemark = new System.Windows.Forms.Label();
            this.Besonderheiten = new System.Windows.Forms.TextBox();
            this.Delete = new System.Windows.Forms.Button();
            this.Police = new System.Windows.Forms.ComboBox();
            this.Scheinnr = new System.Windows.Forms.TextBox();
            this.gesellschaft = new System.Windows.Forms.TextBox();
            this.AttachmentControl1 = new Evdavik.Attachments.AttachmentControl();
            this.linkRisiken = new System.Windows.Forms.LinkLabel();
            this.GroupBox1.SuspendLayout();
            this.boxRisiken.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.versicherungBindingSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // GroupBox1
            // 
            this.GroupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.GroupBox1.BackColor = System.Drawing.Color.Transparent;
            this.GroupBox1.Controls.Add(this.boxRisiken);
            this.GroupBox1.Controls.Add(this.Praemie);
            this.GroupBox1.Controls.Add(this.Hoechstentschaedigung);
            this.GroupBox1.Controls.Add(this.Selbstbehalt);
            this.GroupBox1.Controls.Add(this.Deckungssumme);
            this.GroupBox1.Controls.Add(this.Ende);
            this.GroupBox1.Controls.Add(this.cur4);
            this.GroupBox1.Controls.Add(this.Begin);
            this.GroupBox1.Controls.Add(this.cur3);
            this.GroupBox1.Controls.Add(this.cur2);
            this.GroupBox1.Controls.Add(this.cur1);
            this.GroupBox1.Controls.Add(this.LEnde);
            this.GroupBox1.Controls.Add(this.LBegin);
            this.GroupBox1.Controls.Add(this.LPraemie);
            this.GroupBox1.Controls.Add(this.LNr);
            this.GroupBox1.Controls.Add(this.LMax);
            this.GroupBox1.Controls.Add(this.LSelbstbehalt);
            this.GroupBox1.Controls.Add(this.LDeckung);
            this.GroupBox1.Controls.Add(this.LCompany);
            this.GroupBox1.Controls.Add(this.LPolice);
            this.GroupBox1.Controls.Add(this.LRemark);
            this.GroupBox1.Controls.Add(this.Besonderheiten);
            this.GroupBox1.Controls.Add(this.Delete);
            this.GroupBox1.Controls.Add(this.Police);
            this.GroupBox1.Controls.Add(this.Scheinnr);
            this.GroupBox1.Controls.Add(this.gesellschaft);
            this.GroupBox1.Controls.Add(this.AttachmentControl1);
            this.GroupBox1.Location = new System.Drawing.Point(0, 0);
            this.GroupBox1.Name = "GroupBox1";
            this.GroupBox1.Size = new System.Drawing.Size(812, 177);
            this.GroupBox1.TabIndex = 14;
            this.GroupBox1.TabStop = false;
            // 
            // boxRisiken
            // 
            this.boxRisiken.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.boxRisiken.Controls.Add(this.linkRisiken);
            this.boxRisiken.Location = new System.Drawing.Point(606, 100);
            this.boxRisiken.Name = "boxRisiken";
            this.boxRisiken.Size = new System.Drawing.Size(199, 71);
            this.boxRisiken.TabIndex = 55;
            this.boxRisiken.TabStop = false;
            this.boxRisiken.Text = "Att.Risiken";
            // 
            // Praemie
            // 
            this.Praemie.AutoErrorProvider = false;
            this.Praemie.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.versicherungBindingSource, "praemieSng", true, System.Windows.Forms.DataSourceUpdateMode.OnValidation, null, "N2"));
            this.Praemie.ErrorProvider = this.errorProvider1;
            this.Praemie.Location = new System.Drawing.Point(299, 72);
            this.Praemie.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Praemie.MaxExclusive = false;
            this.Praemie.MaxValue = 1.7976931348623157E+308;
            this.Praemie.MinExclusive = false;
            this.Praemie.MinValue = -1.7976931348623157E+308;
            this.Praemie.Name = "Praemie";
            this.Praemie.Size = new System.Drawing.Size(81, 20);
            this.Praemie.TabIndex = 54;
            this.Praemie.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // versicherungBindingSource
            // 
            this.versicherungBindingSource.DataSource = typeof(teldarel.data.Versicherung);
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // Hoechstentschaedigung
            // 
            this.Hoechstentschaedigung.AutoErrorProvider = false;
            this.Hoechstentschaedigung.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.versicherungBindingSource, "HoechstentschaedigungSng", true, System.Windows.Forms.DataSourceUpdateMode.OnValidation, null, "N2"));
            this.Hoechstentschaedigung.ErrorProvider = this.errorProvider1;
            this.Hoechstentschaedigung.Location = new System.Drawing.Point(420, 30);
            this.Hoechstentschaedigung.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Hoechstentschaedigung.MaxExclusive = false;
            this.Hoechstentschaedigung.MaxValue = 1.7976931348623157E+308;
            this.Hoechstentschaedigung.MinExclusive = false;
            this.Hoechstentschaedigung.MinValue = -1.7976931348623157E+308;
            this.Hoechstentschaedigung.Name = "Hoechstentschaedigung";
            this.Hoechstentschaedigung.Size = new System.Drawing.Size(81, 20);
            this.Hoechstentschaedigung.TabIndex = 53;
            this.Hoechstentschaedigung.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // Selbstbehalt
            // 
            this.Selbstbehalt.AutoErrorProvider = false;
            this.Selbstbehalt.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.versicherungBindingSource, "SelbstbehaltSng", true, System.Windows.Forms.DataSourceUpdateMode.OnValidation, null, "N2"));
            this.Selbstbehalt.ErrorProvider = this.errorProvider1;
            this.Selbstbehalt.Location = new System.Drawing.Point(299, 29);
            this.Selbstbehalt.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Selbstbehalt.MaxExclusive = false;
            this.Selbstbehalt.MaxValue = 1.7976931348623157E+308;
            this.Selbstbehalt.MinExclusive = false;
            this.Selbstbehalt.MinValue = -1.7976931348623157E+308;
            this.Selbstbehalt.Name = "Selbstbehalt";
            this.Selbstbehalt.Size = new System.Drawing.Size(81, 20);
            this.Selbstbehalt.TabIndex = 52;
            this.Selbstbehalt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // Deckungssumme
            // 
            this.Deckungssumme.AutoErrorProvider = false;
            this.Deckungssumme.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.versicherungBindingSource, "DeckungssummeSng", true, System.Windows.Forms.DataSourceUpdateMode.OnValidation, null, "N2"));
            this.Deckungssumme.ErrorProvider = this.errorProvider1;
            this.Deckungssumme.Location = new System.Drawing.Point(178, 29);
            this.Deckungssumme.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Deckungssumme.MaxExclusive = false;
            this.Deckungssumme.MaxValue = 1.7976931348623157E+308;
            this.Deckungssumme.MinExclusive = false;
            this.Deckungssumme.MinValue = -1.7976931348623157E+308;
            this.Deckungssumme.Name = "Deckungssumme";
            this.Deckungssumme.Size = new System.Drawing.Size(81, 20);
            this.Deckungssumme.TabIndex = 51;
            this.Deckungssumme.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // Ende
            // 
            this.Ende.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.versicherungBindingSource, "ende", true));
            this.Ende.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.Ende.Location = new System.Drawing.Point(515, 72);
            this.Ende.Name = "Ende";
            this.Ende.Size = new System.Drawing.Size(82, 20);
            this.Ende.TabIndex = 16;
            // 
            // cur4
            // 
            this.cur4.Location = new System.Drawing.Point(384, 33);
            this.cur4.Name = "cur4";
            this.cur4.Size = new System.Drawing.Size(28, 19);
            this.cur4.TabIndex = 39;
            this.cur4.Text = "cur4";
            // 
            // Begin
            // 
            this.Begin.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.versicherungBindingSource, "beginn", true));
            this.Begin.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.Begin.Location = new System.Drawing.Point(420, 72);
            this.Begin.Name = "Begin";
            this.Begin.Size = new System.Drawing.Size(92, 20);
            this.Begin.TabIndex = 15;
            // 
            // cur3
            // 
            this.cur3.Location = new System.Drawing.Point(264, 33);
            this.cur3.Name = "cur3";
            this.cur3.Size = new System.Drawing.Size(28, 19);
            this.cur3.TabIndex = 38;
            this.cur3.Text = "cur3";
            // 
            // cur2
            // 
            this.cur2.Location = new System.Drawing.Point(505, 33);
            this.cur2.Name = "cur2";
            this.cur2.Size = new System.Drawing.Size(32, 19);
            this.cur2.TabIndex = 37;
            this.cur2.Text = "cur2";
            // 
            // cur1
            // 
            this.cur1.Location = new System.Drawing.Point(385, 75);
            this.cur1.Name = "cur1";
            this.cur1.Size = new System.Drawing.Size(30, 19);
            this.cur1.TabIndex = 36;
            this.cur1.Text = "cur1";
            // 
            // LEnde
            // 
            this.LEnde.AutoSize = true;
            this.LEnde.Location = new System.Drawing.Point(519, 55);
            this.LEnde.Name = "LEnde";
            this.LEnde.Size = new System.Drawing.Size(32, 13);
            this.LEnde.TabIndex = 33;
            this.LEnde.Text = "Ende";
            // 
            // LBegin
            // 
            this.LBegin.AutoSize = true;
            this.LBegin.Location = new System.Drawing.Point(417, 55);
            this.LBegin.Name = "LBegin";
            this.LBegin.Size = new System.Drawing.Size(40, 13);
            this.LBegin.TabIndex = 32;
            this.LBegin.Text = "Beginn";
            // 
            // LPraemie
            // 
            this.LPraemie.AutoSize = true;
            this.LPraemie.Location = new System.Drawing.Point(305, 54);
            this.LPraemie.Name = "LPraemie";
            this.LPraemie.Size = new System.Drawing.Size(39, 13);
            this.LPraemie.TabIndex = 31;
            this.LPraemie.Text = "Prämie";
            // 
            // LNr
            // 
            this.LNr.AutoSize = true;
            this.LNr.Location = new System.Drawing.Point(175, 54);
            this.LNr.Name = "LNr";
            this.LNr.Size = new System.Drawing.Size(57, 13);
            this.LNr.TabIndex = 30;
            this.LNr.Text = "Schein-Nr.";
            // 
            // LMax
            // 
            this.LMax.AutoSize = true;
            this.LMax.Location = new System.Drawing.Point(417, 11);
            this.LMax.Name = "LMax";
            this.LMax.Size = new System.Drawing.Size(111, 13);
            this.LMax.TabIndex = 29;
            this.LMax.Text = "Höchstentschädigung";
            // 
            // LSelbstbehalt
            // 
            this.LSelbstbehalt.AutoSize = true;
            this.LSelbstbehalt.Location = new System.Drawing.Point(305, 12);
            this.LSelbstbehalt.Name = "LSelbstbehalt";
            this.LSelbstbehalt.Size = new System.Drawing.Size(65, 13);
            this.LSelbstbehalt.TabIndex = 28;
            this.LSelbstbehalt.Text = "Selbstbehalt";
            // 
            // LDeckung
            // 
            this.LDeckung.AutoSize = true;
            this.LDeckung.Location = new System.Drawing.Point(175, 11);
            this.LDeckung.Name = "LDeckung";
            this.LDeckung.Size = new System.Drawing.Size(89, 13);
            this.LDeckung.TabIndex = 27;
            this.LDeckung.Text = "Deckungssumme";
            // 
            // LCompany
            // 
            this.LCompany.AutoSize = true;
            this.LCompany.Location = new System.Drawing.Point(14, 54);
            this.LCompany.Name = "LCompany";
            this.LCompany.Size = new System.Drawing.Size(60, 13);
            this.LCompany.TabIndex = 26;
            this.LCompany.Text = "Versicherer";
            // 
            // LPolice
            // 
            this.LPolice.AutoSize = true;
            this.LPolice.Location = new System.Drawing.Point(13, 11);
            this.LPolice.Name = "LPolice";
            this.LPolice.Size = new System.Drawing.Size(36, 13);
            this.LPolice.TabIndex = 25;
            this.LPolice.Text = "Police";
            // 
            // LRemark
            // 
            this.LRemark.AutoSize = true;
            this.LRemark.Location = new System.Drawing.Point(8, 95);
            this.LRemark.Name = "LRemark";
            this.LRemark.Size = new System.Drawing.Size(81, 13);
            this.LRemark.TabIndex = 24;
            this.LRemark.Text = "Besonderheiten";
            // 
            // Besonderheiten
            // 
            this.Besonderheiten.AcceptsReturn = true;
            this.Besonderheiten.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.Besonderheiten.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.versicherungBindingSource, "besonderheiten", true));
            this.Besonderheiten.Location = new System.Drawing.Point(8, 111);
            this.Besonderheiten.Multiline = true;
            this.Besonderheiten.Name = "Besonderheiten";
            this.Besonderheiten.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.Besonderheiten.Size = new System.Drawing.Size(590, 62);
            this.Besonderheiten.TabIndex = 23;
            // 
            // Delete
            // 
            this.Delete.Image = ((System.Drawing.Image)(resources.GetObject("Delete.Image")));
            this.Delete.Location = new System.Drawing.Point(574, 12);
            this.Delete.Name = "Delete";
            this.Delete.Size = new System.Drawing.Size(26, 24);
            this.Delete.TabIndex = 22;
            // 
            // Police
            // 
            this.Police.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.versicherungBindingSource, "police", true));
            this.Police.DropDownWidth = 300;
            this.Police.Location = new System.Drawing.Point(8, 29);
            this.Police.Name = "Police";
            this.Police.Size = new System.Drawing.Size(168, 21);
            this.Police.TabIndex = 21;
            // 
            // Scheinnr
            // 
            this.Scheinnr.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.versicherungBindingSource, "scheinnr", true));
            this.Scheinnr.Location = new System.Drawing.Point(176, 72);
            this.Scheinnr.Name = "Scheinnr";
            this.Scheinnr.Size = new System.Drawing.Size(120, 20);
            this.Scheinnr.TabIndex = 17;
            // 
            // gesellschaft
            // 
            this.gesellschaft.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.versicherungBindingSource, "gesellschaft", true));
            this.gesellschaft.Location = new System.Drawing.Point(8, 72);
            this.gesellschaft.Name = "gesellschaft";
            this.gesellschaft.Size = new System.Drawing.Size(168, 20);
            this.gesellschaft.TabIndex = 16;
            // 
            // AttachmentControl1
            // 
            this.AttachmentControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.AttachmentControl1.BackColor = System.Drawing.Color.Transparent;
            this.AttachmentControl1.Location = new System.Drawing.Point(606, 8);
            this.AttachmentControl1.Name = "AttachmentControl1";
            this.AttachmentControl1.Size = new System.Drawing.Size(200, 100);
            this.AttachmentControl1.TabIndex = 40;
            // 
            // linkRisiken
            // 
            this.linkRisiken.AutoSize = true;
            this.linkRisiken.Dock = System.Windows.Forms.DockStyle.Fill;
            this.linkRisiken.Location = new System.Drawing.Point(3, 16);
            this.linkRisiken.Name = "linkRisiken";
            this.linkRisiken.Size = new System.Drawing.Size(0, 13);
            this.linkRisiken.TabIndex = 0;
            // 
            // LineVersicherung
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.GroupBox1);
            this.Name = "LineVersicherung";
            this.Size = new System.Drawing.Size(812, 182);
            this.GroupBox1.ResumeLayout(false);
            this.GroupBox1.PerformLayout();
            this.boxRisiken.ResumeLayout(false);
            this.boxRisiken.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.versicherungBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        internal System.Windows.Forms.GroupBox GroupBox1;
        private teldarel.data.Versicherung m_vers;
        internal System.Windows.Forms.Label cur4;
        internal System.Windows.Forms.Label cur3;
        internal System.Windows.Forms.Label cur2;
        internal System.Windows.Forms.Label cur1;
        internal System.Windows.Forms.Label LEnde;
        internal System.Windows.Forms.Label LBegin;
        internal System.Windows.Forms.Label LPraemie;
        internal System.Windows.Forms.Label LNr;
        internal System.Windows.Forms.Label LMax;
        internal System.Windows.Forms.Label LSelbstbehalt;
        internal System.Windows.Forms.Label LDeckung;
        internal System.Windows.Forms.Label LCompany;
        internal System.Windows.Forms.Label LPolice;
        internal Evdavik.Attachments.AttachmentControl AttachmentControl1;
        internal System.Windows.Forms.Label LRemark;
        internal System.Windows.Forms.TextBox Besonderheiten;
        internal System.Windows.Forms.Button Delete;
        internal System.Windows.Forms.ComboBox Police;
        internal System.Windows.Forms.TextBox Scheinnr;
        internal System.Windows.Forms.TextBox gesellschaft;
        private System.Windows.Forms.DateTimePicker Ende;
        private System.Windows.Forms.DateTimePicker Begin;
        internal Evdavik.BaseCtrl.DoubleBox Praemie;
        internal Evdavik.BaseCtrl.DoubleBox Hoechstentschaedigung;
        internal Evdavik.BaseCtrl.DoubleBox Selbstbehalt;
        internal Evdavik.BaseCtrl.DoubleBox Deckungssumme;
        private System.Windows.Forms.BindingSource versicherungBindingSource;

        internal System.Windows.Forms.ErrorProvider errorProvider1;
        private System.Windows.Forms.GroupBox boxRisiken;
        private System.Windows.Forms.LinkLabel linkRisiken;
    }
}
