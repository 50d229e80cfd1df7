using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Dravonix
{
    public partial class GeldmarktzinsPage : UserControl
    {
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new Container();
            this.errorProvider1 = new ErrorProvider(this.components);
            this.tableLayoutPanel2 = new TableLayoutPanel();
            this.label1 = new Label();
            this.LSimulationen = new Label();
            this.LNiveau = new Label();
            this.BoxMin = new Evdavik.BaseCtrl.DoubleBox();
            this.BoxMod = new Evdavik.BaseCtrl.DoubleBox();
            this.BoxMax = new Evdavik.BaseCtrl.DoubleBox();
            this.tableLayoutPanel2.SuspendLayout();
            base.SuspendLayout();
            this.tableLayoutPanel2.AutoSize = true;
            this.tableLayoutPanel2.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel2.ColumnCount = 2;
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20f));
            this.tableLayoutPanel2.Controls.Add(this.label1, 0, 3);
            this.tableLayoutPanel2.Controls.Add(this.LSimulationen, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.LNiveau, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this.BoxMin, 1, 0);
            this.tableLayoutPanel2.Controls.Add(this.BoxMod, 1, 1);
            this.tableLayoutPanel2.Controls.Add(this.BoxMax, 1, 3);
            this.tableLayoutPanel2.Location = new Point(0, 0);
            this.tableLayoutPanel2.Margin = new Padding(0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 4;
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
            this.tableLayoutPanel2.Size = new Size(132, 64);
            this.tableLayoutPanel2.TabIndex = 62;
            this.label1.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left)));
            this.label1.AutoSize = true;
            this.label1.Location = new Point(3, 47);
            this.label1.Margin = new Padding(3);
            this.label1.Name = "label1";
            this.label1.Size = new Size(27, 14);
            this.label1.TabIndex = 57;
            this.label1.Text = "Max";
            this.label1.TextAlign = ContentAlignment.MiddleLeft;
            this.LSimulationen.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left)));
            this.LSimulationen.AutoSize = true;
            this.LSimulationen.Location = new Point(3, 3);
            this.LSimulationen.Margin = new Padding(3);
            this.LSimulationen.Name = "LSimulationen";
            this.LSimulationen.Size = new Size(24, 16);
            this.LSimulationen.TabIndex = 50;
            this.LSimulationen.Text = "Min";
            this.LSimulationen.TextAlign = ContentAlignment.MiddleLeft;
            this.LNiveau.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left)));
            this.LNiveau.AutoSize = true;
            this.LNiveau.Location = new Point(3, 25);
            this.LNiveau.Margin = new Padding(3);
            this.LNiveau.Name = "LNiveau";
            this.LNiveau.Size = new Size(28, 16);
            this.LNiveau.TabIndex = 55;
            this.LNiveau.Text = "Mod";
            this.LNiveau.TextAlign = ContentAlignment.MiddleLeft;
            this.BoxMin.ErrorProvider = this.errorProvider1;
            this.BoxMin.Location = new Point(37, 1);
            this.BoxMin.Margin = new Padding(3, 1, 3, 1);
            this.BoxMin.MaxValue = 1.7976931348623157E+308;
            this.BoxMin.MinValue = -1.7976931348623157E+308;
            this.BoxMin.Name = "BoxMin";
            this.BoxMin.Size = new Size(92, 20);
            this.BoxMin.TabIndex = 51;
            this.BoxMin.TextAlign = HorizontalAlignment.Right;
            this.BoxMin.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(BoxMin_ValueValidated);
            this.BoxMod.ErrorProvider = this.errorProvider1;
            this.BoxMod.Location = new Point(37, 23);
            this.BoxMod.Margin = new Padding(3, 1, 3, 1);
            this.BoxMod.MaxValue = 1.7976931348623157E+308;
            this.BoxMod.MinValue = -1.7976931348623157E+308;
            this.BoxMod.Name = "BoxMod";
            this.BoxMod.Size = new Size(92, 20);
            this.BoxMod.TabIndex = 56;
            this.BoxMod.TextAlign = HorizontalAlignment.Right;
            this.BoxMod.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(BoxMod_ValueValidated);
            this.BoxMax.ErrorProvider = this.errorProvider1;
            this.BoxMax.Location = new Point(37, 45);
            this.BoxMax.Margin = new Padding(3, 1, 3, 1);
            this.BoxMax.MaxValue = 1.7976931348623157E+308;
            this.BoxMax.MinValue = -1.7976931348623157E+308;
            this.BoxMax.Name = "BoxMax";
            this.BoxMax.Size = new Size(92, 20);
            this.BoxMax.TabIndex = 58;
            this.BoxMax.TextAlign = HorizontalAlignment.Right;
            this.BoxMax.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(BoxMax_ValueValidated);
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            base.Controls.Add(this.tableLayoutPanel2);
            this.Name = "GeldmarktzinsPage";
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        private IContainer components = null;

        private TableLayoutPanel tableLayoutPanel2;

        internal Label LSimulationen;

        internal Label LNiveau;

        internal Evdavik.BaseCtrl.DoubleBox BoxMin;

        internal Evdavik.BaseCtrl.DoubleBox BoxMod;

        internal Label label1;

        internal Evdavik.BaseCtrl.DoubleBox BoxMax;

        internal ErrorProvider errorProvider1;
    }
}
