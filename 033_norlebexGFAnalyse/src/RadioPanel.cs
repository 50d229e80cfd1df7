/*
 * Shows a fixed five-step scale: radio buttons labelled "-", " ", "o", " ", "+" at 32-pixel steps,
 * grouped in one RadioCollection<int> with values 0 to 4. OnPaint draws a colour band behind each
 * button using BaseColors entries MRC0, MRC2, MRC4, MRC6 and MRC8. InitializeComponent must run
 * first in the constructor, because the buttons it creates are labelled and registered afterwards.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Microsoft.VisualBasic.CompilerServices;

namespace norlebex.GFAnalyse
{
	public class RadioPanel : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// OnPaint reads indexes 0 to 4, so the array must hold at least five colours.
		/// </summary>
		public Color[] colors;
		private RadioCollection<int> rc;

		/// <summary>
		/// Getting returns -1 when nothing is chosen. Setting a negative value stores 0, the "-"
		/// button.
		/// </summary>
		public int check
		{
			get
			{
				object Value = this.rc.check;
				if (Value == null)
				{
					return -1;
				}
				return Conversions.ToInteger(Value);
			}
			set
			{
				if (value >= 0)
				{
					this.rc.check = value;
				}
				else
				{
					this.rc.check = 0;
				}
			}
		}
		internal System.Windows.Forms.RadioButton RadioButton1 { get; set; }

		internal System.Windows.Forms.RadioButton RadioButton2 { get; set; }

		internal System.Windows.Forms.RadioButton RadioButton3 { get; set; }

		internal System.Windows.Forms.RadioButton RadioButton4 { get; set; }

		internal System.Windows.Forms.RadioButton RadioButton5 { get; set; }

		/// <summary> 
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		public RadioPanel()
		{
			//
			// Erforderlich für die Windows Form-Designerunterstützung
			//
			this.InitializeComponent();
			this.colors   = new Color[] { BaseColors.get_Item("MRC0"), BaseColors.get_Item("MRC2"), BaseColors.get_Item("MRC4"),
				BaseColors.get_Item("MRC6"), BaseColors.get_Item("MRC8") };
			this.SetStyle(ControlStyles.SupportsTransparentBackColor, true); 
			this.RadioButton1.Text = "-";
			this.RadioButton2.Text = " ";
			this.RadioButton3.Text = "o";
			this.RadioButton4.Text = " ";
			this.RadioButton5.Text = "+";

			this.BackColor = Color.Transparent;
			// The values 0 to 4 follow the buttons from left to right, so check gives the scale
			// position.
			rc = new RadioCollection<int>();
			rc.add(RadioButton1, 0);
			rc.add(RadioButton2, 1);
			rc.add(RadioButton3, 2);
			rc.add(RadioButton4, 3);
			rc.add(RadioButton5, 4);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			// Band i starts at x = 32*i and is 28 pixels wide. Band 2 covers 64 to 92 behind the
			// button at 66, with a 4-pixel gap before the next band.
			Rectangle r = new Rectangle(0, 0, 28, this.Height);

			for (int i = 0; i<=4; i++)
			{
				using (SolidBrush b = new SolidBrush(colors[i]))
				{
					e.Graphics.FillRectangle(b, r); 
				}
				r.X += 32;
			}
		}

		/// <summary>
		/// Reverses the array in place and does not repaint; the new order appears at the next
		/// paint.
		/// </summary>
		public void ReverseColors()
		{
			System.Array.Reverse(colors);
		}

		/// <summary> 
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Vom Komponenten-Designer generierter Code
		/// <summary> 
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.RadioButton1 = new System.Windows.Forms.RadioButton();
			this.RadioButton2 = new System.Windows.Forms.RadioButton();
			this.RadioButton3 = new System.Windows.Forms.RadioButton();
			this.RadioButton4 = new System.Windows.Forms.RadioButton();
			this.RadioButton5 = new System.Windows.Forms.RadioButton();
			this.SuspendLayout();
			// 
			// RadioButton1
			// 
			this.RadioButton1.BackColor = System.Drawing.Color.Transparent;
			this.RadioButton1.ForeColor = System.Drawing.Color.Black;
			this.RadioButton1.Location = new System.Drawing.Point(2, 0);
			this.RadioButton1.Name = "RadioButton1";
			this.RadioButton1.Size = new System.Drawing.Size(32, 16);
			this.RadioButton1.TabIndex = 0;
			// 
			// RadioButton2
			// 
			this.RadioButton2.BackColor = System.Drawing.Color.Transparent;
			this.RadioButton2.ForeColor = System.Drawing.Color.Black;
			this.RadioButton2.Location = new System.Drawing.Point(34, 0);
			this.RadioButton2.Name = "RadioButton2";
			this.RadioButton2.Size = new System.Drawing.Size(32, 16);
			this.RadioButton2.TabIndex = 1;
			// 
			// RadioButton3
			// 
			this.RadioButton3.BackColor = System.Drawing.Color.Transparent;
			this.RadioButton3.ForeColor = System.Drawing.Color.Black;
			this.RadioButton3.Location = new System.Drawing.Point(66, 0);
			this.RadioButton3.Name = "RadioButton3";
			this.RadioButton3.Size = new System.Drawing.Size(32, 16);
			this.RadioButton3.TabIndex = 2;
			// 
			// RadioButton4
			// 
			this.RadioButton4.BackColor = System.Drawing.Color.Transparent;
			this.RadioButton4.ForeColor = System.Drawing.Color.Black;
			this.RadioButton4.Location = new System.Drawing.Point(98, 0);
			this.RadioButton4.Name = "RadioButton4";
			this.RadioButton4.Size = new System.Drawing.Size(32, 16);
			this.RadioButton4.TabIndex = 3;
			// 
			// RadioButton5
			// 
			this.RadioButton5.BackColor = System.Drawing.Color.Transparent;
			this.RadioButton5.ForeColor = System.Drawing.Color.Black;
			this.RadioButton5.Location = new System.Drawing.Point(130, 0);
			this.RadioButton5.Name = "RadioButton5";
			this.RadioButton5.Size = new System.Drawing.Size(32, 16);
			this.RadioButton5.TabIndex = 4;
			// 
			// RadioPanel
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.RadioButton5,
																		  this.RadioButton4,
																		  this.RadioButton3,
																		  this.RadioButton2,
																		  this.RadioButton1});
			this.Name = "RadioPanel";
			this.Size = new System.Drawing.Size(164, 16);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
