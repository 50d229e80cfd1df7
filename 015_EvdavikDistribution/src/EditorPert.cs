/*
 * Edits the four parameters of an IllustratePert: minimum, most likely value, maximum and lambda,
 * laid out in a four-row table. InitializeComponent must run first because it creates the boxes
 * and labels that the binder then registers under Min, Mod, Max and lambda. The three value boxes
 * accept any double. Lambda must be strictly greater than 0 and has no upper limit set.
 * OnCultureChanged relabels each row from the translator, and OnLoad forces a fresh layout.
 */
namespace Evdavik.Distribution
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Evdavik.BaseData;
    // using Evdavik.BaseGUI;

    [ToolboxBitmap(typeof(EditControl), "Szenario/Verteilungsparameter/Parameter_Pert.gif")]
    public class EditorPert : EditControl
    {
        public EditorPert()
        {
            InitializeComponent();
            m_binder = new teldarel.common.FormattedBinder(typeof (IllustratePert));
            m_binder.AddBinding(DBPertMin, "Min", cur1, "currency");
            m_binder.AddBinding(DBPertNorm, "Mod", cur2, "currency");
            m_binder.AddBinding(DBPertMax, "Max", cur3, "currency");
            m_binder.AddBinding(DBPertLambda, "lambda", cur3, "currency");
        }

        public override void OnCultureChanged()
        {
            // All four captions use keys under Szenario.Dreieck, including the one for Lambda.
            ILocalizeString trans = Central.Instance.Get(Sole.Translator);
            LPertMin .Text = trans["Szenario.Dreieck.Min"];
            LPertMax .Text = trans["Szenario.Dreieck.Max"];
            LPertMod .Text = trans["Szenario.Dreieck.Mod"];
            LPertLambda .Text = trans["Szenario.Dreieck.Lambda"];
        }

        /// <summary>
        /// Nach dem Laden der Komponente wird dafür gesorgt, dass das Layout neu berechnet wird.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnLoad(EventArgs e)
        {
            // base.OnLoad raises the Load event, so the layout is recomputed only after any Load
            // handlers have changed the controls.
            base.OnLoad(e);
            PerformLayout();
        }

        protected override void Dispose(bool disposing)
        {
            // The container owns errorProvider1, so it is released here, and only on explicit
            // disposal.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components;
        private TableLayoutPanel tableLayoutPanel1;
        internal System.Windows.Forms.Label LPertMin;
        internal System.Windows.Forms.Label cur3;
        internal System.Windows.Forms.Label cur1;
        internal System.Windows.Forms.Label LPertMod;
        internal System.Windows.Forms.Label cur2;
        internal Evdavik.BaseCtrl.DoubleBox DBPertNorm;
        internal Evdavik.BaseCtrl.DoubleBox DBPertMax;
        internal System.Windows.Forms.Label LPertMax;
        internal Evdavik.BaseCtrl.DoubleBox DBPertMin;
        internal System.Windows.Forms.Label LPertLambda;
        internal Evdavik.BaseCtrl.DoubleBox DBPertLambda;
        internal System.Windows.Forms.ErrorProvider errorProvider1;

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung -
        /// der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.LPertLambda = new System.Windows.Forms.Label();
            this.LPertMin = new System.Windows.Forms.Label();
            this.cur3 = new System.Windows.Forms.Label();
            this.cur1 = new System.Windows.Forms.Label();
            this.LPertMod = new System.Windows.Forms.Label();
            this.cur2 = new System.Windows.Forms.Label();
            this.DBPertNorm = new Evdavik.BaseCtrl.DoubleBox();
            this.DBPertMax = new Evdavik.BaseCtrl.DoubleBox();
            this.LPertMax = new System.Windows.Forms.Label();
            this.DBPertMin = new Evdavik.BaseCtrl.DoubleBox();
            this.DBPertLambda = new Evdavik.BaseCtrl.DoubleBox();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.LPertLambda, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.LPertMin, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.cur3, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.cur1, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.LPertMod, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.cur2, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.DBPertNorm, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.DBPertMax, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.LPertMax, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.DBPertMin, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.DBPertLambda, 1, 3);
            this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 4;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(229, 88);
            this.tableLayoutPanel1.TabIndex = 55;
            // 
            // LPertLambda
            // 
            this.LPertLambda.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.LPertLambda.AutoSize = true;
            this.LPertLambda.Location = new System.Drawing.Point(3, 72);
            this.LPertLambda.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            this.LPertLambda.Name = "LPertLambda";
            this.LPertLambda.Size = new System.Drawing.Size(45, 13);
            this.LPertLambda.TabIndex = 54;
            this.LPertLambda.Text = "Lambda";
            this.LPertLambda.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LPertMin
            // 
            this.LPertMin.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.LPertMin.AutoSize = true;
            this.LPertMin.Location = new System.Drawing.Point(3, 6);
            this.LPertMin.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            this.LPertMin.Name = "LPertMin";
            this.LPertMin.Size = new System.Drawing.Size(98, 13);
            this.LPertMin.TabIndex = 48;
            this.LPertMin.Text = "kleinster Wert (Min)";
            this.LPertMin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cur3
            // 
            this.cur3.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.cur3.AutoSize = true;
            this.cur3.Location = new System.Drawing.Point(213, 50);
            this.cur3.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            this.cur3.Name = "cur3";
            this.cur3.Size = new System.Drawing.Size(13, 13);
            this.cur3.TabIndex = 53;
            this.cur3.Text = "€";
            // 
            // cur1
            // 
            this.cur1.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.cur1.AutoSize = true;
            this.cur1.Location = new System.Drawing.Point(213, 28);
            this.cur1.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            this.cur1.Name = "cur1";
            this.cur1.Size = new System.Drawing.Size(13, 13);
            this.cur1.TabIndex = 47;
            this.cur1.Text = "€";
            // 
            // LPertMod
            // 
            this.LPertMod.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.LPertMod.AutoSize = true;
            this.LPertMod.BackColor = System.Drawing.Color.Transparent;
            this.LPertMod.Location = new System.Drawing.Point(3, 28);
            this.LPertMod.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            this.LPertMod.Name = "LPertMod";
            this.LPertMod.Size = new System.Drawing.Size(79, 13);
            this.LPertMod.TabIndex = 46;
            this.LPertMod.Text = "häufigster Wert";
            // 
            // cur2
            // 
            this.cur2.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.cur2.AutoSize = true;
            this.cur2.Location = new System.Drawing.Point(213, 6);
            this.cur2.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            this.cur2.Name = "cur2";
            this.cur2.Size = new System.Drawing.Size(13, 13);
            this.cur2.TabIndex = 52;
            this.cur2.Text = "€";
            // 
            // DBPertNorm
            // 
            this.DBPertNorm.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DBPertNorm.EmptyStringValue = Double.NaN;
            this.DBPertNorm.ErrorProvider = this.errorProvider1;
            this.DBPertNorm.Format = null;
            this.DBPertNorm.Location = new System.Drawing.Point(107, 23);
            this.DBPertNorm.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.DBPertNorm.MaxExclusive = false;
            this.DBPertNorm.MaxValue = Double.MaxValue;
            this.DBPertNorm.MinExclusive = false;
            this.DBPertNorm.MinValue = Double.MinValue;
            this.DBPertNorm.Name = "DBPertNorm";
            this.DBPertNorm.Size = new System.Drawing.Size(100, 20);
            this.DBPertNorm.TabIndex = 43;
            this.DBPertNorm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // DBPertMax
            // 
            this.DBPertMax.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DBPertMax.EmptyStringValue = Double.NaN;
            this.DBPertMax.ErrorProvider = this.errorProvider1;
            this.DBPertMax.Format = null;
            this.DBPertMax.Location = new System.Drawing.Point(107, 45);
            this.DBPertMax.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.DBPertMax.MaxExclusive = false;
            this.DBPertMax.MaxValue = Double.MaxValue;
            this.DBPertMax.MinExclusive = false;
            this.DBPertMax.MinValue = Double.MinValue;
            this.DBPertMax.Name = "DBPertMax";
            this.DBPertMax.Size = new System.Drawing.Size(100, 20);
            this.DBPertMax.TabIndex = 44;
            this.DBPertMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // LPertMax
            // 
            this.LPertMax.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.LPertMax.AutoSize = true;
            this.LPertMax.Location = new System.Drawing.Point(3, 50);
            this.LPertMax.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            this.LPertMax.Name = "LPertMax";
            this.LPertMax.Size = new System.Drawing.Size(95, 13);
            this.LPertMax.TabIndex = 49;
            this.LPertMax.Text = "größter Wert (Max)";
            this.LPertMax.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // DBPertMin
            // 
            this.DBPertMin.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DBPertMin.EmptyStringValue = Double.NaN;
            this.DBPertMin.ErrorProvider = this.errorProvider1;
            this.DBPertMin.Format = null;
            this.DBPertMin.Location = new System.Drawing.Point(107, 1);
            this.DBPertMin.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.DBPertMin.MaxExclusive = false;
            this.DBPertMin.MaxValue = Double.MaxValue;
            this.DBPertMin.MinExclusive = false;
            this.DBPertMin.MinValue = Double.MinValue;
            this.DBPertMin.Name = "DBPertMin";
            this.DBPertMin.Size = new System.Drawing.Size(100, 20);
            this.DBPertMin.TabIndex = 42;
            this.DBPertMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // DBPertLambda
            // 
            this.DBPertLambda.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DBPertLambda.EmptyStringValue = Double.NaN;
            this.DBPertLambda.ErrorProvider = this.errorProvider1;
            this.DBPertLambda.Format = null;
            this.DBPertLambda.Location = new System.Drawing.Point(107, 67);
            this.DBPertLambda.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.DBPertLambda.MaxExclusive = false;
            this.DBPertLambda.MaxValue = Double.NaN;
            this.DBPertLambda.MinExclusive = true;
            this.DBPertLambda.MinValue = 0D;
            this.DBPertLambda.Name = "DBPertLambda";
            this.DBPertLambda.Size = new System.Drawing.Size(100, 20);
            this.DBPertLambda.TabIndex = 55;
            this.DBPertLambda.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // EditorPert
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "EditorPert";
            this.Size = new System.Drawing.Size(235, 94);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
