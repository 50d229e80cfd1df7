namespace norlebex.Risiken.Szenario.Verteilung
{

    public partial class EditNormalCF : System.Windows.Forms.UserControl, Evdavik.Distribution.IDistributionControl
    {
        private teldarel.data.IllustrateNormalCF m_param;
        private System.ComponentModel.IContainer components;

        //UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //Für den Windows Form-Designer ist die Erstellung durch den Benutzer nicht notwendig.
        //Die Methode kann mit dem Windows Form-Designer geändert werden.
        //Verwenden Sie nicht den Code-Editor zur Bearbeitung.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            LKurtosis = new System.Windows.Forms.Label();
            cur2 = new System.Windows.Forms.Label();
            LHoehe = new System.Windows.Forms.Label();
            Label7 = new System.Windows.Forms.Label();
            StdAbwAbsolute = new Evdavik.BaseCtrl.DoubleBox();
            cur1 = new System.Windows.Forms.Label();
            LStreuung = new System.Windows.Forms.Label();
            hoehe = new Evdavik.BaseCtrl.DoubleBox();
            RadioRelative = new System.Windows.Forms.RadioButton();
            StdAbwRelative = new Evdavik.BaseCtrl.DoubleBox();
            RadioAbsolute = new System.Windows.Forms.RadioButton();
            LSkew = new System.Windows.Forms.Label();
            Skew = new Evdavik.BaseCtrl.DoubleBox();
            Kurtosis = new Evdavik.BaseCtrl.DoubleBox();
            tableLayoutPanel1.SuspendLayout();
            components = new System.ComponentModel.Container();
            errorProvider1 = new System.Windows.Forms.ErrorProvider(components);
            ((System.ComponentModel.ISupportInitialize)errorProvider1).BeginInit();
            SuspendLayout();
            // 
            // errorProvider1
            // 
            errorProvider1.ContainerControl = this;
            // 
            // tableLayoutPanel1
            // 
            tableLayoutPanel1.AutoSize = true;
            tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            tableLayoutPanel1.ColumnCount = 4;
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tableLayoutPanel1.Controls.Add(LKurtosis, 0, 4);
            tableLayoutPanel1.Controls.Add(cur2, 3, 2);
            tableLayoutPanel1.Controls.Add(LHoehe, 0, 0);
            tableLayoutPanel1.Controls.Add(Label7, 3, 1);
            tableLayoutPanel1.Controls.Add(StdAbwAbsolute, 2, 2);
            tableLayoutPanel1.Controls.Add(cur1, 3, 0);
            tableLayoutPanel1.Controls.Add(LStreuung, 0, 1);
            tableLayoutPanel1.Controls.Add(hoehe, 2, 0);
            tableLayoutPanel1.Controls.Add(RadioRelative, 1, 1);
            tableLayoutPanel1.Controls.Add(StdAbwRelative, 2, 1);
            tableLayoutPanel1.Controls.Add(RadioAbsolute, 1, 2);
            tableLayoutPanel1.Controls.Add(LSkew, 0, 3);
            tableLayoutPanel1.Controls.Add(Skew, 2, 3);
            tableLayoutPanel1.Controls.Add(Kurtosis, 2, 4);
            tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.RowCount = 5;
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.Size = new System.Drawing.Size(261, 110);
            tableLayoutPanel1.TabIndex = 0;
            // 
            // LKurtosis
            // 
            LKurtosis.AutoSize = true;
            LKurtosis.BackColor = System.Drawing.Color.Transparent;
            LKurtosis.Location = new System.Drawing.Point(3, 92);
            LKurtosis.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            LKurtosis.Name = "LKurtosis";
            LKurtosis.Size = new System.Drawing.Size(44, 13);
            LKurtosis.TabIndex = 48;
            LKurtosis.Text = "Kurtosis";
            // 
            // cur2
            // 
            cur2.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            cur2.AutoSize = true;
            cur2.Location = new System.Drawing.Point(243, 44);
            cur2.Name = "cur2";
            cur2.Size = new System.Drawing.Size(13, 22);
            cur2.TabIndex = 44;
            cur2.Text = "€";
            cur2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LHoehe
            // 
            LHoehe.AutoSize = true;
            LHoehe.BackColor = System.Drawing.Color.Transparent;
            LHoehe.Location = new System.Drawing.Point(3, 4);
            LHoehe.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            LHoehe.Name = "LHoehe";
            LHoehe.Size = new System.Drawing.Size(80, 13);
            LHoehe.TabIndex = 37;
            LHoehe.Text = "Erwartungswert";
            // 
            // Label7
            // 
            Label7.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Label7.AutoSize = true;
            Label7.Location = new System.Drawing.Point(243, 22);
            Label7.Name = "Label7";
            Label7.Size = new System.Drawing.Size(15, 22);
            Label7.TabIndex = 41;
            Label7.Text = "%";
            Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // StdAbwAbsolute
            // 
            StdAbwAbsolute.EmptyStringValue = double.NaN;
            StdAbwAbsolute.ErrorProvider = errorProvider1;
            StdAbwAbsolute.Location = new System.Drawing.Point(137, 45);
            StdAbwAbsolute.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            StdAbwAbsolute.MaxExclusive = false;
            StdAbwAbsolute.MaxValue = double.NaN;
            StdAbwAbsolute.MinExclusive = false;
            StdAbwAbsolute.MinValue = 0d;
            StdAbwAbsolute.Name = "StdAbwAbsolute";
            StdAbwAbsolute.Size = new System.Drawing.Size(100, 20);
            StdAbwAbsolute.TabIndex = 43;
            StdAbwAbsolute.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            StdAbwAbsolute.ValueValidated += StdAbwAbsolute_ValueValidated;
            // 
            // cur1
            // 
            cur1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            cur1.AutoSize = true;
            cur1.Location = new System.Drawing.Point(243, 0);
            cur1.Name = "cur1";
            cur1.Size = new System.Drawing.Size(13, 22);
            cur1.TabIndex = 39;
            cur1.Text = "€";
            cur1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LStreuung
            // 
            LStreuung.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            LStreuung.AutoSize = true;
            LStreuung.Location = new System.Drawing.Point(3, 22);
            LStreuung.Name = "LStreuung";
            tableLayoutPanel1.SetRowSpan(LStreuung, 2);
            LStreuung.Size = new System.Drawing.Size(108, 44);
            LStreuung.TabIndex = 42;
            LStreuung.Text = "Standardabweichung";
            LStreuung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // hoehe
            // 
            hoehe.EmptyStringValue = double.NaN;
            hoehe.ErrorProvider = errorProvider1;
            hoehe.Location = new System.Drawing.Point(137, 1);
            hoehe.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            hoehe.MaxExclusive = false;
            hoehe.MaxValue = double.NaN;
            hoehe.MinExclusive = false;
            hoehe.MinValue = double.NaN;
            hoehe.Name = "hoehe";
            hoehe.Size = new System.Drawing.Size(100, 20);
            hoehe.TabIndex = 38;
            hoehe.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            hoehe.ValueValidated += hoehe_ValueValidated;
            // 
            // RadioRelative
            // 
            RadioRelative.AutoSize = true;
            RadioRelative.Location = new System.Drawing.Point(117, 26);
            RadioRelative.Margin = new System.Windows.Forms.Padding(3, 4, 3, 3);
            RadioRelative.Name = "RadioRelative";
            RadioRelative.Size = new System.Drawing.Size(14, 13);
            RadioRelative.TabIndex = 45;
            RadioRelative.CheckedChanged += RadioRelative_CheckedChanged;
            // 
            // StdAbwRelative
            // 
            StdAbwRelative.EmptyStringValue = double.NaN;
            StdAbwRelative.ErrorProvider = errorProvider1;
            StdAbwRelative.Location = new System.Drawing.Point(137, 23);
            StdAbwRelative.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            StdAbwRelative.MaxExclusive = false;
            StdAbwRelative.MaxValue = double.NaN;
            StdAbwRelative.MinExclusive = false;
            StdAbwRelative.MinValue = 0d;
            StdAbwRelative.Name = "StdAbwRelative";
            StdAbwRelative.Size = new System.Drawing.Size(62, 20);
            StdAbwRelative.TabIndex = 40;
            StdAbwRelative.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            StdAbwRelative.ValueValidated += StdAbwRelative_ValueValidated;
            // 
            // RadioAbsolute
            // 
            RadioAbsolute.AutoSize = true;
            RadioAbsolute.Location = new System.Drawing.Point(117, 48);
            RadioAbsolute.Margin = new System.Windows.Forms.Padding(3, 4, 3, 3);
            RadioAbsolute.Name = "RadioAbsolute";
            RadioAbsolute.Size = new System.Drawing.Size(14, 13);
            RadioAbsolute.TabIndex = 46;
            // 
            // LSkew
            // 
            LSkew.AutoSize = true;
            LSkew.BackColor = System.Drawing.Color.Transparent;
            LSkew.Location = new System.Drawing.Point(3, 70);
            LSkew.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            LSkew.Name = "LSkew";
            LSkew.Size = new System.Drawing.Size(43, 13);
            LSkew.TabIndex = 47;
            LSkew.Text = "Schiefe";
            // 
            // Skew
            // 
            Skew.EmptyStringValue = double.NaN;
            Skew.ErrorProvider = errorProvider1;
            Skew.Location = new System.Drawing.Point(137, 67);
            Skew.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            Skew.MaxExclusive = false;
            Skew.MaxValue = double.NaN;
            Skew.MinExclusive = false;
            Skew.MinValue = double.NaN;
            Skew.Name = "Skew";
            Skew.Size = new System.Drawing.Size(100, 20);
            Skew.TabIndex = 49;
            Skew.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            Skew.ValueValidated += Skew_ValueValidated;
            // 
            // Kurtosis
            // 
            Kurtosis.EmptyStringValue = double.NaN;
            Kurtosis.ErrorProvider = errorProvider1;
            Kurtosis.Location = new System.Drawing.Point(137, 89);
            Kurtosis.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            Kurtosis.MaxExclusive = false;
            Kurtosis.MaxValue = double.NaN;
            Kurtosis.MinExclusive = false;
            Kurtosis.MinValue = 0d;
            Kurtosis.Name = "Kurtosis";
            Kurtosis.Size = new System.Drawing.Size(100, 20);
            Kurtosis.TabIndex = 50;
            Kurtosis.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            Kurtosis.ValueValidated += Kurtosis_ValueValidated;
            // 
            // EditNormalCF
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            AutoSize = true;
            AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            Controls.Add(tableLayoutPanel1);
            Name = "EditNormalCF";
            Size = new System.Drawing.Size(264, 113);
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        internal System.Windows.Forms.Label cur2;
        internal System.Windows.Forms.Label LHoehe;
        internal System.Windows.Forms.Label Label7;
        internal Evdavik.BaseCtrl.DoubleBox StdAbwAbsolute;
        internal System.Windows.Forms.Label cur1;
        internal System.Windows.Forms.Label LStreuung;
        internal Evdavik.BaseCtrl.DoubleBox hoehe;
        internal System.Windows.Forms.RadioButton RadioRelative;
        internal Evdavik.BaseCtrl.DoubleBox StdAbwRelative;
        internal System.Windows.Forms.RadioButton RadioAbsolute;
        internal System.Windows.Forms.Label LKurtosis;
        internal System.Windows.Forms.Label LSkew;
        internal Evdavik.BaseCtrl.DoubleBox Skew;
        internal Evdavik.BaseCtrl.DoubleBox Kurtosis;
        internal System.Windows.Forms.ErrorProvider errorProvider1;
    }
}
