/*
 * Draws a read-only scale: five 20-pixel colour bands at 24-pixel steps and, when position is a
 * number, a blue dot with a white ring. The dot's left edge is at 4 + position*24, so whole and
 * fractional positions both map onto the bands. position starts as NaN, which draws no dot, and
 * setting it does not repaint the control.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace norlebex.Forms
{
	public class DisplayPanel : System.Windows.Forms.UserControl
	{
		public Color[] colors;
		protected float m_value;

		private const float radius = 6f;

		/// <summary>
		/// Example: position 2 puts the dot from 52 to 64, centred at 58 on band 2, which spans 48
		/// to 68.
		/// </summary>
		public float position
		{
			get { return m_value; }
			set	{ m_value = value; }
		}

		/// <summary> 
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		public DisplayPanel()
		{
			//
			// Erforderlich für die Windows Form-Designerunterstützung
			//
			this.InitializeComponent();
			this.colors   = new Color[] { Color.FromArgb(185, 233, 220), Color.FromArgb(205, 245, 235), 
				Color.FromArgb(214, 213, 208), Color.FromArgb(241, 214, 181), Color.FromArgb(234, 194, 146) };
			this.SetStyle(ControlStyles.SupportsTransparentBackColor, true); 
			this.BackColor = Color.Transparent;
			this.m_value = float.NaN;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			Rectangle r = new Rectangle(0, 0, 20, this.Height);

			for (int i = 0; i<=4; i++)
			{
				using (Brush b = new SolidBrush(colors[i]))
				{
					e.Graphics.FillRectangle(b, r); 
				}
				r.X += 24;
			}

			// NaN means no value, so only the bands are drawn.
			if (!float.IsNaN(this.m_value))
			{
				float tempx = m_value * 24;
				// The diameter of 12 equals twice radius, so subtracting radius from half the
				// height centres the dot; a height of 24 puts its top at 6.
				RectangleF zaeler = new RectangleF(4 + tempx, this.Height / 2f - radius, 12, 12);
				e.Graphics.FillEllipse(Brushes.Blue, zaeler);
				e.Graphics.DrawEllipse(Pens.White, zaeler);
			}

		}

		/// <summary>
		/// Reverses the band order in place. The position still counts from the left, and the
		/// change shows only at the next paint.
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
			this.SuspendLayout();
			this.Name = "RadioPanel";
			this.Size = new System.Drawing.Size(104, 24);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
