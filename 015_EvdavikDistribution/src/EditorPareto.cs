/*
 * Edits the two parameters of an IllustratePareto: a lower bound entered as a percentage from 0 to
 * 100, and an exponent that must be greater than 0. The constructor builds the controls first,
 * then registers both input boxes with the binder under the property names grenze and potenz.
 * SetParameter passes the illustration to the base class and keeps a typed reference.
 * OnCultureChanged replaces the designer captions with translated text.
 */
namespace Evdavik.Distribution
{
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Evdavik.BaseData;
    // using Evdavik.BaseGUI;

    [ToolboxBitmap(typeof(EditControl), "Szenario/Verteilungsparameter/Parameter_Pareto.gif")]
    public class EditorPareto : EditControl
    {
        /// <summary>
        /// Holds null whenever SetParameter receives an Illustration that is not an
        /// IllustratePareto, because the `as` cast yields null instead of throwing.
        /// </summary>
        private IllustratePareto m_param;
        private System.ComponentModel.IContainer components;
        private TableLayoutPanel tableLayoutPanel1;
        internal System.Windows.Forms.Label LExponent;
        internal Evdavik.BaseCtrl.DoubleBox PotenzBox;
        internal Label Cur1;
        internal Evdavik.BaseCtrl.PercentBox QuantilBox;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        internal Label LParetoFrom;
        internal ErrorProvider errorProvider1;

        public EditorPareto()
        {
            InitializeComponent();
            m_binder = new teldarel.common.FormattedBinder(typeof (IllustratePareto));
            // Both bindings pass Cur1 together with "currency", so the same label is attached to
            // both input boxes.
            m_binder.AddBinding(QuantilBox, "grenze", Cur1, "currency");
            m_binder.AddBinding(PotenzBox, "potenz", Cur1, "currency");
        }

        public override void OnCultureChanged()
        {
            ILocalizeString trans = Central.Instance.Get(Sole.Translator);
            LParetoFrom.Text = trans["Szenario.Pareto.Grenze"];
            LExponent.Text = trans["Szenario.Pareto.Exponent"];
        }

        public override void SetParameter(Illustration value, teldarel.common.INumberFormatCluster nfc)
        {
            base.SetParameter(value, nfc);
            this.m_param = value as IllustratePareto;
        }

        protected override void Dispose(bool disposing)
        {
            // errorProvider1 was created inside components, so disposing the container also
            // disposes it.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.PotenzBox = new Evdavik.BaseCtrl.DoubleBox();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.LParetoFrom = new System.Windows.Forms.Label();
            this.QuantilBox = new Evdavik.BaseCtrl.PercentBox();
            this.Cur1 = new System.Windows.Forms.Label();
            this.LExponent = new System.Windows.Forms.Label();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.flowLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.PotenzBox, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.flowLayoutPanel1, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.LExponent, 0, 4);
            this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(154, 44);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // PotenzBox
            // 
            this.PotenzBox.AllowNull = false;
            this.PotenzBox.AutoErrorProvider = false;
            this.PotenzBox.ErrorProvider = this.errorProvider1;
            this.PotenzBox.Format = null;
            this.PotenzBox.Location = new System.Drawing.Point(89, 23);
            this.PotenzBox.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.PotenzBox.MaxExclusive = false;
            this.PotenzBox.MinExclusive = true;
            this.PotenzBox.MinValue = 0D;
            this.PotenzBox.Name = "PotenzBox";
            this.PotenzBox.Size = new System.Drawing.Size(62, 20);
            this.PotenzBox.TabIndex = 49;
            this.PotenzBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.SetColumnSpan(this.flowLayoutPanel1, 4);
            this.flowLayoutPanel1.Controls.Add(this.LParetoFrom);
            this.flowLayoutPanel1.Controls.Add(this.QuantilBox);
            this.flowLayoutPanel1.Controls.Add(this.Cur1);
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.flowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(114, 22);
            this.flowLayoutPanel1.TabIndex = 50;
            this.flowLayoutPanel1.WrapContents = false;
            // 
            // LParetoFrom
            // 
            this.LParetoFrom.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.LParetoFrom.AutoSize = true;
            this.LParetoFrom.BackColor = System.Drawing.Color.Transparent;
            this.LParetoFrom.Location = new System.Drawing.Point(3, 3);
            this.LParetoFrom.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.LParetoFrom.Name = "LParetoFrom";
            this.LParetoFrom.Size = new System.Drawing.Size(24, 16);
            this.LParetoFrom.TabIndex = 45;
            this.LParetoFrom.Text = "Min";
            this.LParetoFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // QuantilBox
            // 
            this.QuantilBox.AllowNull = false;
            this.QuantilBox.AutoErrorProvider = false;
            this.QuantilBox.ErrorProvider = this.errorProvider1;
            this.QuantilBox.Format = null;
            this.QuantilBox.Location = new System.Drawing.Point(30, 1);
            this.QuantilBox.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.QuantilBox.MaxExclusive = false;
            this.QuantilBox.MaxValue = 100D;
            this.QuantilBox.MinExclusive = false;
            this.QuantilBox.MinValue = 0D;
            this.QuantilBox.Name = "QuantilBox";
            this.QuantilBox.Size = new System.Drawing.Size(68, 20);
            this.QuantilBox.TabIndex = 46;
            this.QuantilBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // Cur1
            // 
            this.Cur1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.Cur1.AutoSize = true;
            this.Cur1.Location = new System.Drawing.Point(101, 3);
            this.Cur1.Margin = new System.Windows.Forms.Padding(0, 3, 0, 3);
            this.Cur1.Name = "Cur1";
            this.Cur1.Size = new System.Drawing.Size(13, 16);
            this.Cur1.TabIndex = 47;
            this.Cur1.Text = "€";
            this.Cur1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LExponent
            // 
            this.LExponent.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.LExponent.BackColor = System.Drawing.Color.Transparent;
            this.LExponent.Location = new System.Drawing.Point(3, 22);
            this.LExponent.Name = "LExponent";
            this.LExponent.Size = new System.Drawing.Size(80, 22);
            this.LExponent.TabIndex = 50;
            this.LExponent.Text = "Exp";
            this.LExponent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // EditorPareto
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "EditorPareto";
            this.Size = new System.Drawing.Size(160, 50);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
