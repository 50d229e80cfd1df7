namespace norlebex.KreditSpiegel
{
    partial class FormulaControl
    {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.Absolute1 = new Evdavik.BaseCtrl.DoubleBox();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.BoxMember3 = new System.Windows.Forms.ComboBox();
            this.BoxMember2 = new System.Windows.Forms.ComboBox();
            this.BoxMember1 = new System.Windows.Forms.ComboBox();
            this.BoxOperation = new System.Windows.Forms.ComboBox();
            this.Label8 = new System.Windows.Forms.Label();
            this.Faktor3 = new Evdavik.BaseCtrl.DoubleBox();
            this.Label6 = new System.Windows.Forms.Label();
            this.Faktor2 = new Evdavik.BaseCtrl.DoubleBox();
            this.LabelObergrenze = new System.Windows.Forms.Label();
            this.Label9 = new System.Windows.Forms.Label();
            this.Faktor1 = new Evdavik.BaseCtrl.DoubleBox();
            this.Label3 = new System.Windows.Forms.Label();
            this.BoxBezugsPeriode = new System.Windows.Forms.ComboBox();
            this.lblPeriode = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // Absolute1
            // 
            this.Absolute1.AllowNull = false;
            this.Absolute1.AutoErrorProvider = false;
            this.Absolute1.ErrorProvider = this.errorProvider1;
            this.Absolute1.Location = new System.Drawing.Point(153, 96);
            this.Absolute1.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Absolute1.MaxExclusive = false;
            this.Absolute1.MinExclusive = false;
            this.Absolute1.MinValue = 0D;
            this.Absolute1.Name = "Absolute1";
            this.Absolute1.Size = new System.Drawing.Size(123, 20);
            this.Absolute1.TabIndex = 80;
            this.Absolute1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.Absolute1.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.Absolute1_ValueValidated);
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // BoxMember3
            // 
            this.BoxMember3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.BoxMember3.FormattingEnabled = true;
            this.BoxMember3.Location = new System.Drawing.Point(229, 70);
            this.BoxMember3.Name = "BoxMember3";
            this.BoxMember3.Size = new System.Drawing.Size(178, 21);
            this.BoxMember3.TabIndex = 79;
            this.BoxMember3.SelectedIndexChanged += new System.EventHandler(this.BoxMember3_SelectedIndexChanged);
            // 
            // BoxMember2
            // 
            this.BoxMember2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.BoxMember2.FormattingEnabled = true;
            this.BoxMember2.Location = new System.Drawing.Point(229, 46);
            this.BoxMember2.Name = "BoxMember2";
            this.BoxMember2.Size = new System.Drawing.Size(178, 21);
            this.BoxMember2.TabIndex = 78;
            this.BoxMember2.SelectedIndexChanged += new System.EventHandler(this.BoxMember2_SelectedIndexChanged);
            // 
            // BoxMember1
            // 
            this.BoxMember1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.BoxMember1.FormattingEnabled = true;
            this.BoxMember1.Location = new System.Drawing.Point(229, 22);
            this.BoxMember1.Name = "BoxMember1";
            this.BoxMember1.Size = new System.Drawing.Size(178, 21);
            this.BoxMember1.TabIndex = 77;
            this.BoxMember1.SelectedIndexChanged += new System.EventHandler(this.BoxMember1_SelectedIndexChanged);
            // 
            // BoxOperation
            // 
            this.BoxOperation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.BoxOperation.FormattingEnabled = true;
            this.BoxOperation.Location = new System.Drawing.Point(22, 48);
            this.BoxOperation.Name = "BoxOperation";
            this.BoxOperation.Size = new System.Drawing.Size(121, 21);
            this.BoxOperation.TabIndex = 76;
            this.BoxOperation.SelectedIndexChanged += new System.EventHandler(this.BoxOperation_SelectedIndexChanged);
            // 
            // Label8
            // 
            this.Label8.AutoSize = true;
            this.Label8.Location = new System.Drawing.Point(211, 75);
            this.Label8.Name = "Label8";
            this.Label8.Size = new System.Drawing.Size(12, 13);
            this.Label8.TabIndex = 74;
            this.Label8.Text = "x";
            // 
            // Faktor3
            // 
            this.Faktor3.AllowNull = false;
            this.Faktor3.AutoErrorProvider = false;
            this.Faktor3.ErrorProvider = this.errorProvider1;
            this.Faktor3.Location = new System.Drawing.Point(153, 71);
            this.Faktor3.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Faktor3.MaxExclusive = false;
            this.Faktor3.MinExclusive = false;
            this.Faktor3.MinValue = 0D;
            this.Faktor3.Name = "Faktor3";
            this.Faktor3.Size = new System.Drawing.Size(52, 20);
            this.Faktor3.TabIndex = 75;
            this.Faktor3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.Faktor3.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.Faktor3_ValueValidated);
            // 
            // Label6
            // 
            this.Label6.AutoSize = true;
            this.Label6.Location = new System.Drawing.Point(211, 51);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(12, 13);
            this.Label6.TabIndex = 72;
            this.Label6.Text = "x";
            // 
            // Faktor2
            // 
            this.Faktor2.AllowNull = false;
            this.Faktor2.AutoErrorProvider = false;
            this.Faktor2.ErrorProvider = this.errorProvider1;
            this.Faktor2.Location = new System.Drawing.Point(153, 47);
            this.Faktor2.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Faktor2.MaxExclusive = false;
            this.Faktor2.MinExclusive = false;
            this.Faktor2.MinValue = 0D;
            this.Faktor2.Name = "Faktor2";
            this.Faktor2.Size = new System.Drawing.Size(52, 20);
            this.Faktor2.TabIndex = 73;
            this.Faktor2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.Faktor2.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.Faktor2_ValueValidated);
            // 
            // LabelObergrenze
            // 
            this.LabelObergrenze.AutoSize = true;
            this.LabelObergrenze.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LabelObergrenze.Location = new System.Drawing.Point(3, 3);
            this.LabelObergrenze.Name = "LabelObergrenze";
            this.LabelObergrenze.Size = new System.Drawing.Size(332, 13);
            this.LabelObergrenze.TabIndex = 70;
            this.LabelObergrenze.Text = "Wenn Kennzahl besser (kleiner) als Kennzahl-Obergrenze";
            // 
            // Label9
            // 
            this.Label9.AutoSize = true;
            this.Label9.Location = new System.Drawing.Point(211, 25);
            this.Label9.Name = "Label9";
            this.Label9.Size = new System.Drawing.Size(12, 13);
            this.Label9.TabIndex = 68;
            this.Label9.Text = "x";
            // 
            // Faktor1
            // 
            this.Faktor1.AllowNull = false;
            this.Faktor1.AutoErrorProvider = false;
            this.Faktor1.ErrorProvider = this.errorProvider1;
            this.Faktor1.Location = new System.Drawing.Point(153, 21);
            this.Faktor1.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Faktor1.MaxExclusive = false;
            this.Faktor1.MinExclusive = false;
            this.Faktor1.MinValue = 0D;
            this.Faktor1.Name = "Faktor1";
            this.Faktor1.Size = new System.Drawing.Size(52, 20);
            this.Faktor1.TabIndex = 69;
            this.Faktor1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.Faktor1.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.Faktor1_ValueValidated);
            // 
            // Label3
            // 
            this.Label3.AutoSize = true;
            this.Label3.Location = new System.Drawing.Point(3, 23);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(127, 13);
            this.Label3.TabIndex = 71;
            this.Label3.Text = "maximaler Kreditrahmen =";
            this.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // BoxBezugsPeriode
            // 
            this.BoxBezugsPeriode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.BoxBezugsPeriode.FormattingEnabled = true;
            this.BoxBezugsPeriode.Location = new System.Drawing.Point(153, 120);
            this.BoxBezugsPeriode.Name = "BoxBezugsPeriode";
            this.BoxBezugsPeriode.Size = new System.Drawing.Size(254, 21);
            this.BoxBezugsPeriode.TabIndex = 81;
            this.BoxBezugsPeriode.SelectedIndexChanged += new System.EventHandler(this.BoxBezugsPeriode_SelectedIndexChanged);
            // 
            // lblPeriode
            // 
            this.lblPeriode.AutoSize = true;
            this.lblPeriode.Location = new System.Drawing.Point(22, 118);
            this.lblPeriode.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblPeriode.Name = "lblPeriode";
            this.lblPeriode.Size = new System.Drawing.Size(103, 13);
            this.lblPeriode.TabIndex = 82;
            this.lblPeriode.Text = "Kennzahl Werte aus";
            // 
            // FormulaControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblPeriode);
            this.Controls.Add(this.BoxBezugsPeriode);
            this.Controls.Add(this.Absolute1);
            this.Controls.Add(this.BoxMember3);
            this.Controls.Add(this.BoxMember2);
            this.Controls.Add(this.BoxMember1);
            this.Controls.Add(this.BoxOperation);
            this.Controls.Add(this.Label8);
            this.Controls.Add(this.Faktor3);
            this.Controls.Add(this.Label6);
            this.Controls.Add(this.Faktor2);
            this.Controls.Add(this.LabelObergrenze);
            this.Controls.Add(this.Label9);
            this.Controls.Add(this.Faktor1);
            this.Controls.Add(this.Label3);
            this.Name = "FormulaControl";
            this.Size = new System.Drawing.Size(416, 145);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        internal Evdavik.BaseCtrl.DoubleBox Absolute1;
        internal System.Windows.Forms.ComboBox BoxMember3;
        internal System.Windows.Forms.ComboBox BoxMember2;
        internal System.Windows.Forms.ComboBox BoxMember1;
        internal System.Windows.Forms.ComboBox BoxOperation;
        private System.Windows.Forms.Label Label8;
        internal Evdavik.BaseCtrl.DoubleBox Faktor3;
        private System.Windows.Forms.Label Label6;
        internal Evdavik.BaseCtrl.DoubleBox Faktor2;
        private System.Windows.Forms.Label LabelObergrenze;
        private System.Windows.Forms.Label Label9;
        internal Evdavik.BaseCtrl.DoubleBox Faktor1;
        private System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.ErrorProvider errorProvider1;
        private System.Windows.Forms.Label lblPeriode;
        private System.Windows.Forms.ComboBox BoxBezugsPeriode;
    }
}
