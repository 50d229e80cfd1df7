namespace norlebex.Risiken.Szenario.Verteilung
{
    public partial class EditPower : System.Windows.Forms.UserControl, Evdavik.Distribution.IDistributionControl
    {
        private teldarel.data.IllustrateGamma m_param;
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
            components = new System.ComponentModel.Container();
            cur1 = new System.Windows.Forms.Label();
            LPowerTheta = new Evdavik.BaseCtrl.DoubleBox();
            errorProvider1 = new System.Windows.Forms.ErrorProvider(components);
            LTheta = new System.Windows.Forms.Label();
            LPowerAlpha = new Evdavik.BaseCtrl.DoubleBox();
            LAlpha = new System.Windows.Forms.Label();
            cur2 = new System.Windows.Forms.Label();
            tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)errorProvider1).BeginInit();
            tableLayoutPanel1.SuspendLayout();
            SuspendLayout();
            // 
            // cur1
            // 
            cur1.AutoSize = true;
            cur1.Location = new System.Drawing.Point(150, 26);
            cur1.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            cur1.Name = "cur1";
            cur1.Size = new System.Drawing.Size(10, 13);
            cur1.TabIndex = 47;
            cur1.Text = " ";
            // 
            // LPowerTheta
            // 
            LPowerTheta.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            LPowerTheta.EmptyStringValue = double.NaN;
            LPowerTheta.ErrorProvider = errorProvider1;
            LPowerTheta.Location = new System.Drawing.Point(44, 23);
            LPowerTheta.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            LPowerTheta.MaxExclusive = false;
            LPowerTheta.MaxValue = double.MaxValue;
            LPowerTheta.MinExclusive = true;
            LPowerTheta.MinValue = 0d;
            LPowerTheta.Name = "LPowerTheta";
            LPowerTheta.Size = new System.Drawing.Size(100, 20);
            LPowerTheta.TabIndex = 43;
            LPowerTheta.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            LPowerTheta.ValueValidated += Theta_ValueValidated;
            // 
            // errorProvider1
            // 
            errorProvider1.ContainerControl = this;
            // 
            // LTheta
            // 
            LTheta.AutoSize = true;
            LTheta.BackColor = System.Drawing.Color.Transparent;
            LTheta.Location = new System.Drawing.Point(3, 26);
            LTheta.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            LTheta.Name = "LTheta";
            LTheta.Size = new System.Drawing.Size(35, 13);
            LTheta.TabIndex = 46;
            LTheta.Text = "Theta";
            // 
            // LPowerAlpha
            // 
            LPowerAlpha.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            LPowerAlpha.EmptyStringValue = double.NaN;
            LPowerAlpha.ErrorProvider = errorProvider1;
            LPowerAlpha.Location = new System.Drawing.Point(44, 1);
            LPowerAlpha.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            LPowerAlpha.MaxExclusive = false;
            LPowerAlpha.MaxValue = double.MaxValue;
            LPowerAlpha.MinExclusive = true;
            LPowerAlpha.MinValue = 0d;
            LPowerAlpha.Name = "LPowerAlpha";
            LPowerAlpha.Size = new System.Drawing.Size(100, 20);
            LPowerAlpha.TabIndex = 42;
            LPowerAlpha.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            LPowerAlpha.ValueValidated += Alpha_ValueValidated;
            // 
            // LAlpha
            // 
            LAlpha.AutoSize = true;
            LAlpha.Location = new System.Drawing.Point(3, 4);
            LAlpha.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            LAlpha.Name = "LAlpha";
            LAlpha.Size = new System.Drawing.Size(34, 13);
            LAlpha.TabIndex = 48;
            LAlpha.Text = "Alpha";
            LAlpha.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cur2
            // 
            cur2.AutoSize = true;
            cur2.Location = new System.Drawing.Point(150, 4);
            cur2.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            cur2.Name = "cur2";
            cur2.Size = new System.Drawing.Size(10, 13);
            cur2.TabIndex = 52;
            cur2.Text = " ";
            // 
            // tableLayoutPanel1
            // 
            tableLayoutPanel1.AutoSize = true;
            tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            tableLayoutPanel1.ColumnCount = 3;
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            tableLayoutPanel1.Controls.Add(LAlpha, 0, 0);
            tableLayoutPanel1.Controls.Add(cur1, 2, 1);
            tableLayoutPanel1.Controls.Add(LTheta, 0, 1);
            tableLayoutPanel1.Controls.Add(cur2, 2, 0);
            tableLayoutPanel1.Controls.Add(LPowerTheta, 1, 1);
            tableLayoutPanel1.Controls.Add(LPowerAlpha, 1, 0);
            tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.RowCount = 4;
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.Size = new System.Drawing.Size(167, 44);
            tableLayoutPanel1.TabIndex = 54;
            // 
            // EditPower
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            AutoSize = true;
            AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            Controls.Add(tableLayoutPanel1);
            Name = "EditPower";
            Size = new System.Drawing.Size(170, 47);
            ((System.ComponentModel.ISupportInitialize)errorProvider1).EndInit();
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        internal System.Windows.Forms.Label cur1;
        internal Evdavik.BaseCtrl.DoubleBox LPowerTheta;
        internal System.Windows.Forms.Label LTheta;
        internal Evdavik.BaseCtrl.DoubleBox LPowerAlpha;
        internal System.Windows.Forms.Label LAlpha;
        internal System.Windows.Forms.Label cur2;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.ErrorProvider errorProvider1;
    }
}
