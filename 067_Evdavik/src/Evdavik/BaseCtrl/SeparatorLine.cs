/*
 * Draws a horizontal rule as a thin dark-gray panel, optionally preceded by a caption label. When
 * text is given, the constructor sizes the label to the measured text and moves the panel to its
 * right and down to mid-height.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.BaseCtrl
{
    public class SeparatorLine : UserControl
    {
        private Label LabelControl;
        private Panel Panel1;
        private IContainer components;

        public SeparatorLine(string text = "")
        {
            InitializeComponent();
            // initializing settings
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            BackColor = Color.Transparent;

            var g = CreateGraphics();

            if (text != "")
            {
                LabelControl.Visible = true;
                LabelControl.Text = text;
                Height = 20;

                // Measured text width plus a 5-pixel gap, rounded, so 60.4 gives 65.
                LabelControl.Width = (int)Math.Round(g.MeasureString(LabelControl.Text, LabelControl.Font).Width + 5);
                Panel1.Left = LabelControl.Width;
                // Shrinking by the label width keeps the panel's right edge where it was.
                Panel1.Width -= LabelControl.Width;
                // With a 2-pixel line, a top of 9 centres it in the 20-pixel height.
                Panel1.Top = 9;
            }

            g.Dispose();

            // Anchoring
            Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            LabelControl = new Label();
            Panel1 = new Panel();
            SuspendLayout();

            LabelControl.BackColor = Color.Transparent;
            LabelControl.Name = "LabelControl";
            LabelControl.Size = new Size(276, 20);
            LabelControl.TabIndex = 36;
            LabelControl.TextAlign = ContentAlignment.MiddleLeft;
            LabelControl.Visible = false;

            Panel1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            Panel1.BackColor = Color.DarkGray;
            Panel1.Name = "Panel1";
            Panel1.Size = new Size(398, 2);
            Panel1.TabIndex = 37;

            Controls.AddRange(new Control[] { Panel1, LabelControl });
            Name = "SeparatorLine";
            Size = new Size(400, 2);
            ResumeLayout(false);
        }
    }
}
