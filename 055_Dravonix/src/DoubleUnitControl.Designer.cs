namespace Dravonix
{
    partial class DoubleUnitControl : global::System.Windows.Forms.UserControl
    {
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }


        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Designer-Variable.
        /// </summary>
        private global::System.ComponentModel.IContainer components = null;
        private global::System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private global::System.Windows.Forms.Label m_Unit;
        public global::Evdavik.BaseCtrl.DoubleBox m_Number;
        internal global::System.Windows.Forms.ErrorProvider errorProvider1;

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.flowLayoutPanel1 = new global::System.Windows.Forms.FlowLayoutPanel();
            this.m_Number = new global::Evdavik.BaseCtrl.DoubleBox();
            this.m_Unit = new global::System.Windows.Forms.Label();
            this.flowLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            this.components = new global::System.ComponentModel.Container();
            this.errorProvider1 = new global::System.Windows.Forms.ErrorProvider(this.components);
            ((global::System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.errorProvider1.ContainerControl = this;
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.AutoSizeMode = global::System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flowLayoutPanel1.Controls.Add(this.m_Number);
            this.flowLayoutPanel1.Controls.Add(this.m_Unit);
            this.flowLayoutPanel1.Location = new global::System.Drawing.Point(0, 0);
            this.flowLayoutPanel1.Margin = new global::System.Windows.Forms.Padding(0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new global::System.Drawing.Size(101, 20);
            this.flowLayoutPanel1.TabIndex = 0;
            this.m_Number.ErrorProvider = this.errorProvider1;
            this.m_Number.Location = new global::System.Drawing.Point(0, 0);
            this.m_Number.Margin = new global::System.Windows.Forms.Padding(0);
            this.m_Number.MaxValue = global::System.Double.MaxValue;
            this.m_Number.MinValue = global::System.Double.MinValue;
            this.m_Number.Name = "m_Number";
            this.m_Number.Size = new global::System.Drawing.Size(80, 20);
            this.m_Number.TabIndex = 17;
            this.m_Number.TextAlign = global::System.Windows.Forms.HorizontalAlignment.Right;
            this.m_Unit.Anchor = ((global::System.Windows.Forms.AnchorStyles)((global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Bottom)));
            this.m_Unit.AutoSize = true;
            this.m_Unit.Location = new global::System.Drawing.Point(83, 1);
            this.m_Unit.Margin = new global::System.Windows.Forms.Padding(3, 1, 3, 1);
            this.m_Unit.Name = "m_Unit";
            this.m_Unit.Size = new global::System.Drawing.Size(15, 18);
            this.m_Unit.TabIndex = 18;
            this.m_Unit.Text = "%";
            this.m_Unit.TextAlign = global::System.Drawing.ContentAlignment.MiddleLeft;
            //
            // DoubleUnitControl
            //
            this.AutoScaleDimensions = new global::System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.flowLayoutPanel1);
            this.Margin = new global::System.Windows.Forms.Padding(0);
            this.Name = "DoubleUnitControl";
            this.Size = new global::System.Drawing.Size(114, 20);
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            ((global::System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
