/*
 * Builds a row of vertical header labels, one per given name, and lines them up with the columns
 * of a shared alignment layout. GetFormAlign first reserves at least 30 inner width in columns 1
 * to N. SetFormAlign then moves each label to its column's inner left and widens the control to
 * the last column.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using Evdavik.BaseCtrl;

namespace norlebex.Holding
{
	public class RFMixTitleLine : UserControl, IFormAlign
	{
		protected List<Control> m_labels;
		protected int m_NumAlternatives;
		private IContainer components;
	
		public RFMixTitleLine(string[] names)
		{
			InitializeComponent();
			m_NumAlternatives = names.Length;
			m_labels = new List<Control>();
			// Label a shows names[a - 1] and belongs to layout column a, so columns are counted
			// from 1.
			for (int a = 1; a <= m_NumAlternatives; a++)
			{
				Label label = new VerticalLabel()
				{
					Name = String.Format("Label{0}", a)
				};
				label.Text = names[a - 1];
				label.BackColor = Color.White;
				label.Font = new Font("Verdana", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((System.Byte)(0)));
				label.ForeColor = Color.Black;
				// Every label starts at the same spot and gets its real Left only in SetFormAlign.
				label.Location = new Point(250, 2);
				label.Size = new Size(30, 200);
				label.AutoSize = false;
				label.TabIndex = 50;
				label.TextAlign = ContentAlignment.TopLeft;
				m_labels.Add(label);
			}
			Controls.AddRange(m_labels.ToArray());
			// The style must be set before BackColor becomes Transparent, or WinForms rejects that
			// color.
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			BackColor = Color.Transparent;
			Height = 200;
		}
	
		public void GetFormAlign(FormAlignLayout pfl)
		{
			for (int a = 1; a <= m_NumAlternatives; a++)
			{
				// The minimum of 30 matches the label width set above.
				pfl[a].InnerMinimum(30);
			}
		}
	
		public void SetFormAlign(FormAlignLayout pfl)
		{
			for (int a = 1; a <= m_NumAlternatives; a++)
			{
				m_labels[a - 1].Left = pfl[a].InnerLeft;
			}
			// The + 1 makes the width include the last column's right edge pixel.
			Width = pfl.LastColumn.AbsoluteRight + 1;
		}
		
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		}
	}
}
