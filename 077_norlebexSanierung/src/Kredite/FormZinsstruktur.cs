/*
 * Edits four interest rates of a term structure (1, 3, 5 and 10 years), each shown in a grid row
 * as a label, a number box and a percent sign. SetData copies the rates from a SaniData into the
 * boxes as percent values, and GetData writes the box values back into the same fields; the caller
 * decides when each one runs. All four boxes report input errors through one shared ErrorProvider,
 * and an empty box stands for NaN.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
// using Render;
using Evdavik.BaseCtrl;

namespace norlebex.Sanierung.Kredite
{
    public class FormZinsstruktur : UserControl
    {
        private IContainer components;
        internal Label Label1;
        internal Label Label2;
        internal Label Label3;
        internal Label Label4;
        internal DoubleBox DoubleBox1;
        internal DoubleBox DoubleBox3;
        internal DoubleBox DoubleBox5;
        internal GroupBox GroupBox1;
        internal TableLayoutPanel TableLayoutPanel1;
        internal DoubleBox DoubleBox10;
        internal Label Label5;
        internal Label Label6;
        internal Label Label7;
        internal Label Label8;
        internal ErrorProvider errorProvider1;

        public FormZinsstruktur()
        {
            InitializeComponent();
        }
        public void SetData(SaniData fi)
        {
            DoubleBox1.SetPercentValue(fi.Zinsstruktur.EUR1Y);
            DoubleBox3.SetPercentValue(fi.Zinsstruktur.EUR3Y);
            DoubleBox5.SetPercentValue(fi.Zinsstruktur.EUR5Y);
            DoubleBox10.SetPercentValue(fi.Zinsstruktur.EUR10Y);
        }
        /// <summary>
        /// The out arguments write straight into the fields of fi.Zinsstruktur, so the passed
        /// object is changed in place.
        /// </summary>
        public void GetData(SaniData fi)
        {
            DoubleBox1.GetPercentValue(out fi.Zinsstruktur.EUR1Y);
            DoubleBox3.GetPercentValue(out fi.Zinsstruktur.EUR3Y);
            DoubleBox5.GetPercentValue(out fi.Zinsstruktur.EUR5Y);
            DoubleBox10.GetPercentValue(out fi.Zinsstruktur.EUR10Y);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.Label1 = new Label();
            this.Label2 = new Label();
            this.Label3 = new Label();
            this.Label4 = new Label();
            this.DoubleBox1 = new DoubleBox();
            this.DoubleBox3 = new DoubleBox();
            this.DoubleBox5 = new DoubleBox();
            this.GroupBox1 = new GroupBox();
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this.DoubleBox10 = new DoubleBox();
            this.Label5 = new Label();
            this.Label6 = new Label();
            this.Label7 = new Label();
            this.Label8 = new Label();
            this.GroupBox1.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            this.components = new Container();
            this.errorProvider1 = new ErrorProvider(this.components);
            ((ISupportInitialize)this.errorProvider1).BeginInit();
            this.errorProvider1.ContainerControl = this;
            // 
            // Label1
            // 
            this.Label1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.Label1.AutoSize = true;
            this.Label1.Location = new Point(9, 0);
            this.Label1.Name = "Label1";
            this.Label1.Size = new Size(20, 22);
            this.Label1.TabIndex = 0;
            this.Label1.Text = "1Y";
            this.Label1.TextAlign = ContentAlignment.MiddleRight;
            // 
            // Label2
            // 
            this.Label2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.Label2.AutoSize = true;
            this.Label2.Location = new Point(9, 22);
            this.Label2.Name = "Label2";
            this.Label2.Size = new Size(20, 22);
            this.Label2.TabIndex = 1;
            this.Label2.Text = "3Y";
            this.Label2.TextAlign = ContentAlignment.MiddleRight;
            // 
            // Label3
            // 
            this.Label3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.Label3.AutoSize = true;
            this.Label3.Location = new Point(9, 44);
            this.Label3.Name = "Label3";
            this.Label3.Size = new Size(20, 22);
            this.Label3.TabIndex = 2;
            this.Label3.Text = "5Y";
            this.Label3.TextAlign = ContentAlignment.MiddleRight;
            // 
            // Label4
            // 
            this.Label4.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.Label4.AutoSize = true;
            this.Label4.Location = new Point(3, 66);
            this.Label4.Name = "Label4";
            this.Label4.Size = new Size(26, 22);
            this.Label4.TabIndex = 3;
            this.Label4.Text = "10Y";
            this.Label4.TextAlign = ContentAlignment.MiddleRight;
            // 
            // DoubleBox1
            // 
            this.DoubleBox1.EmptyStringValue = double.NaN;
            this.DoubleBox1.ErrorProvider = this.errorProvider1;
            this.DoubleBox1.Format = null;
            this.DoubleBox1.Location = new Point(35, 1);
            this.DoubleBox1.Margin = new Padding(3, 1, 3, 1);
            this.DoubleBox1.MaxExclusive = false;
            this.DoubleBox1.MaxValue = double.MaxValue;
            this.DoubleBox1.MinExclusive = false;
            this.DoubleBox1.MinValue = double.MinValue;
            this.DoubleBox1.Name = "DoubleBox1";
            this.DoubleBox1.Size = new Size(53, 20);
            this.DoubleBox1.TabIndex = 4;
            this.DoubleBox1.TextAlign = HorizontalAlignment.Right;
            // 
            // DoubleBox3
            // 
            this.DoubleBox3.EmptyStringValue = double.NaN;
            this.DoubleBox3.ErrorProvider = this.errorProvider1;
            this.DoubleBox3.Format = null;
            this.DoubleBox3.Location = new Point(35, 23);
            this.DoubleBox3.Margin = new Padding(3, 1, 3, 1);
            this.DoubleBox3.MaxExclusive = false;
            this.DoubleBox3.MaxValue = double.MaxValue;
            this.DoubleBox3.MinExclusive = false;
            this.DoubleBox3.MinValue = double.MinValue;
            this.DoubleBox3.Name = "DoubleBox3";
            this.DoubleBox3.Size = new Size(53, 20);
            this.DoubleBox3.TabIndex = 5;
            this.DoubleBox3.TextAlign = HorizontalAlignment.Right;
            // 
            // DoubleBox5
            // 
            this.DoubleBox5.EmptyStringValue = double.NaN;
            this.DoubleBox5.ErrorProvider = this.errorProvider1;
            this.DoubleBox5.Format = null;
            this.DoubleBox5.Location = new Point(35, 45);
            this.DoubleBox5.Margin = new Padding(3, 1, 3, 1);
            this.DoubleBox5.MaxExclusive = false;
            this.DoubleBox5.MaxValue = double.MaxValue;
            this.DoubleBox5.MinExclusive = false;
            this.DoubleBox5.MinValue = double.MinValue;
            this.DoubleBox5.Name = "DoubleBox5";
            this.DoubleBox5.Size = new Size(53, 20);
            this.DoubleBox5.TabIndex = 6;
            this.DoubleBox5.TextAlign = HorizontalAlignment.Right;
            // 
            // GroupBox1
            // 
            this.GroupBox1.AutoSize = true;
            this.GroupBox1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.GroupBox1.BackColor = Color.Transparent;
            this.GroupBox1.Controls.Add(this.TableLayoutPanel1);
            this.GroupBox1.Location = new Point(3, 3);
            this.GroupBox1.Name = "GroupBox1";
            this.GroupBox1.Size = new Size(118, 107);
            this.GroupBox1.TabIndex = 1;
            this.GroupBox1.TabStop = false;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.AutoSize = true;
            this.TableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.TableLayoutPanel1.ColumnCount = 3;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.TableLayoutPanel1.Controls.Add(this.Label1, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.Label2, 0, 1);
            this.TableLayoutPanel1.Controls.Add(this.Label3, 0, 2);
            this.TableLayoutPanel1.Controls.Add(this.Label4, 0, 3);
            this.TableLayoutPanel1.Controls.Add(this.DoubleBox1, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.DoubleBox3, 1, 1);
            this.TableLayoutPanel1.Controls.Add(this.DoubleBox5, 1, 2);
            this.TableLayoutPanel1.Controls.Add(this.DoubleBox10, 1, 3);
            this.TableLayoutPanel1.Controls.Add(this.Label5, 2, 0);
            this.TableLayoutPanel1.Controls.Add(this.Label6, 2, 1);
            this.TableLayoutPanel1.Controls.Add(this.Label7, 2, 2);
            this.TableLayoutPanel1.Controls.Add(this.Label8, 2, 3);
            this.TableLayoutPanel1.Dock = DockStyle.Fill;
            this.TableLayoutPanel1.Location = new Point(3, 16);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 4;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.TableLayoutPanel1.Size = new Size(112, 88);
            this.TableLayoutPanel1.TabIndex = 0;
            // 
            // DoubleBox10
            // 
            this.DoubleBox10.EmptyStringValue = double.NaN;
            this.DoubleBox10.ErrorProvider = this.errorProvider1;
            this.DoubleBox10.Format = null;
            this.DoubleBox10.Location = new Point(35, 67);
            this.DoubleBox10.Margin = new Padding(3, 1, 3, 1);
            this.DoubleBox10.MaxExclusive = false;
            this.DoubleBox10.MaxValue = double.MaxValue;
            this.DoubleBox10.MinExclusive = false;
            this.DoubleBox10.MinValue = double.MinValue;
            this.DoubleBox10.Name = "DoubleBox10";
            this.DoubleBox10.Size = new Size(53, 20);
            this.DoubleBox10.TabIndex = 7;
            this.DoubleBox10.TextAlign = HorizontalAlignment.Right;
            // 
            // Label5
            // 
            this.Label5.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.Label5.AutoSize = true;
            this.Label5.Location = new Point(94, 0);
            this.Label5.Name = "Label5";
            this.Label5.Size = new Size(15, 22);
            this.Label5.TabIndex = 8;
            this.Label5.Text = "%";
            this.Label5.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // Label6
            // 
            this.Label6.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.Label6.AutoSize = true;
            this.Label6.Location = new Point(94, 22);
            this.Label6.Name = "Label6";
            this.Label6.Size = new Size(15, 22);
            this.Label6.TabIndex = 9;
            this.Label6.Text = "%";
            this.Label6.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // Label7
            // 
            this.Label7.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.Label7.AutoSize = true;
            this.Label7.Location = new Point(94, 44);
            this.Label7.Name = "Label7";
            this.Label7.Size = new Size(15, 22);
            this.Label7.TabIndex = 10;
            this.Label7.Text = "%";
            this.Label7.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // Label8
            // 
            this.Label8.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.Label8.AutoSize = true;
            this.Label8.Location = new Point(94, 66);
            this.Label8.Name = "Label8";
            this.Label8.Size = new Size(15, 22);
            this.Label8.TabIndex = 11;
            this.Label8.Text = "%";
            this.Label8.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // FormZinsstruktur
            // 
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.GroupBox1);
            this.Name = "FormZinsstruktur";
            this.GroupBox1.ResumeLayout(false);
            this.GroupBox1.PerformLayout();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.TableLayoutPanel1.PerformLayout();
            ((ISupportInitialize)this.errorProvider1).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
