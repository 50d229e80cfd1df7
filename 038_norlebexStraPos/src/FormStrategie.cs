/*
 * Arranges four DimensionPanel instances in a two-by-two grid under a help button, one panel per
 * group of a strategy catalog. The constructor stores the catalog and the inventory before calling
 * InitPanel. InitPanel binds each panel to its group and aligns the two rows, and OnSizeChanged
 * keeps the grid centered horizontally.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Services;

namespace norlebex.StraPos
{
	public class FormStrategie : BaseControl
	{
		internal DimensionPanel Panel1;
		internal DimensionPanel Panel2;
		internal DimensionPanel Panel3;
		internal DimensionPanel Panel4;
		private System.ComponentModel.IContainer components;
		private Button ShowHelp;
		protected Strategieinventar inv;

		private readonly Strategien m_katalog;

		public FormStrategie(Strategieinventar inv, Strategien katalog)
		{
			m_katalog = katalog;
			SuspendLayout();
			InitializeComponent();
			this.inv = inv;
			InitPanel();
			ResumeLayout(performLayout: false);
			DisableDemo(this);
			ShowHelp.BackColor = BaseColors.Background;
			ShowHelp.Text = _CentralServices.Translator(Central.Instance)["SPos.Hintergrundinformationen"];
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			Panel1 = new DimensionPanel();
			Panel2 = new DimensionPanel();
			Panel3 = new DimensionPanel();
			Panel4 = new DimensionPanel();
			ShowHelp = new Button();
			SuspendLayout();
			Panel1.CausesValidation = false;
			Panel1.ForeColor = Color.FromArgb(0, 25, 64);
			Panel1.Location = new Point(8, 32);
			Panel1.Name = "Panel1";
			Panel1.Size = new Size(296, 128);
			Panel1.TabIndex = 0;
			Panel2.CausesValidation = false;
			Panel2.ForeColor = Color.FromArgb(0, 25, 64);
			Panel2.Location = new Point(320, 32);
			Panel2.Name = "Panel2";
			Panel2.Size = new Size(296, 128);
			Panel2.TabIndex = 1;
			Panel3.CausesValidation = false;
			Panel3.ForeColor = Color.FromArgb(0, 25, 64);
			Panel3.Location = new Point(8, 168);
			Panel3.Name = "Panel3";
			Panel3.Size = new Size(296, 128);
			Panel3.TabIndex = 2;
			Panel4.CausesValidation = false;
			Panel4.ForeColor = Color.FromArgb(0, 25, 64);
			Panel4.Location = new Point(320, 168);
			Panel4.Name = "Panel4";
			Panel4.Size = new Size(296, 128);
			Panel4.TabIndex = 3;
			ShowHelp.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			ShowHelp.BackColor = Color.FromArgb(185, 233, 220);
			ShowHelp.FlatStyle = FlatStyle.Popup;
			ShowHelp.ForeColor = Color.FromArgb(0, 25, 64);
			ShowHelp.Location = new Point(8, 0);
			ShowHelp.Name = "ShowHelp";
			ShowHelp.Size = new Size(608, 24);
			ShowHelp.TabIndex = 4;
			ShowHelp.Text = "Hintergrundinformationen";
			ShowHelp.UseVisualStyleBackColor = false;
			ShowHelp.Click += Show_Click;
			AutoScroll = true;
			BackColor = Color.Gainsboro;
			CausesValidation = false;
			Controls.Add(ShowHelp);
			Controls.Add(Panel4);
			Controls.Add(Panel3);
			Controls.Add(Panel2);
			Controls.Add(Panel1);
			Name = "FormStrategie";
			Size = new Size(632, 304);
			ResumeLayout(false);
		}

		public void InitPanel()
		{
			Strategien katalog = m_katalog;
			// Groups are matched by index to the first four catalog entries, so fewer than four
			// groups makes this indexing throw.
			StrategieGroupInventar[] groups = inv.groups(katalog);
			Panel1.InitPanel(groups[0], katalog.katalog[0], linktitle: true, adddimension: false);
			Panel2.InitPanel(groups[1], katalog.katalog[1], linktitle: true, adddimension: false);
			Panel3.InitPanel(groups[2], katalog.katalog[2], linktitle: true, adddimension: false);
			Panel4.InitPanel(groups[3], katalog.katalog[3], linktitle: true, adddimension: false);
			// Both panels in a row take the taller height, and the second row starts 8 pixels
			// below the first.
			Panel1.Height = Math.Max(Panel1.Height, Panel2.Height);
			Panel2.Height = Panel1.Height;
			Panel3.Top = Panel1.Bottom + 8;
			Panel4.Top = Panel1.Bottom + 8;
			Panel3.Height = Math.Max(Panel3.Height, Panel4.Height);
			Panel4.Height = Panel3.Height;
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			// At 630 pixels or wider the grid is centered: at Width 830 the left column sits at
			// 108 and the right column at 420. Narrower widths fall back to the fixed positions.
			if (Width >= 630)
			{
				Panel1.Left = (int)Math.Round(8.0 + ((double)Width - 630.0) / 2.0);
				Panel3.Left = (int)Math.Round(8.0 + ((double)Width - 630.0) / 2.0);
				Panel2.Left = Panel1.Left + 312;
				Panel4.Left = Panel3.Left + 312;
			}
			else
			{
				Panel1.Left = 8;
				Panel3.Left = 8;
				Panel2.Left = 320;
				Panel4.Left = 320;
			}
			base.OnSizeChanged(e);
		}

		private void Show_Click(object sender, EventArgs e)
		{
			// Opens the background document named by Katalog.showfile.
			DocumentLinkItemHandler.OpenDocument(Katalog.showfile);
		}
	}
}
