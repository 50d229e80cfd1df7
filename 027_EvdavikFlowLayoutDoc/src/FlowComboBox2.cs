/*
 * Shows only the selected FlowLayoutDocument and opens a pop-up list on click. Items are wrapped
 * in ComboBoxItem, which measures a document by resetting it and laying it out at a given width.
 * The preferred size measures the selected document and adds the margin. Painting fills the
 * background and draws that document shifted by the top-left margin. One static
 * FlowComboBoxDropDown serves every instance. Each click hands it this control's item list and
 * places it under the control, kept inside the working area.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.FlowLayoutDoc {
	public class FlowComboBox2 : UserControl
	{
		internal class ComboBoxItem
		{
			public FlowLayoutDocument doc;
			public Size MeasureDoc(Graphics g, float Width)
			{
				doc.Reset();
				doc.Layout(new FlowLayout(g, Width, false));
				return new Size((int)Math.Ceiling(doc[0].Size.Width), (int)Math.Ceiling(doc[0].Size.Height));
			}
			public ComboBoxItem(FlowLayoutDocument doc)
			{
				this.doc = doc;
			}
		}
		internal List<ComboBoxItem> m_items;
		protected int m_SelectedIndex;
		/// <summary>
		/// Static, so all instances share one pop-up; SetData points it at the control clicked
		/// last.
		/// </summary>
		protected static FlowComboBoxDropDown dlg;

		public delegate void SelectedIndexChangedHandler(FlowComboBox2 sender);
		public event SelectedIndexChangedHandler SelectedIndexChanged;
		public void OnSelectedIndexChanged()
		{
			if (SelectedIndexChanged != null)
				SelectedIndexChanged(this);
		}

		public FlowComboBox2()
			: base()
		{
			// -1 marks no selection.
			m_SelectedIndex = -1;
			m_items = new List<ComboBoxItem>();
			InitializeComponent();
			this.AutoSize = true;
		}

		public void AddItem(FlowLayoutDocument doc)
		{
			m_items.Add(new ComboBoxItem(doc));
		}

		/// <summary>
		/// n must be a valid index; layout and repaint run only when the selected document is
		/// replaced.
		/// </summary>
		public void SetItem(int n, FlowLayoutDocument doc)
		{
			m_items[n].doc = doc;
			if (n == m_SelectedIndex)
			{
				this.PerformLayout();
				this.Invalidate();
			}
		}

		public override System.Drawing.Size GetPreferredSize(System.Drawing.Size proposedSize)
		{
			// Without a valid selection the height is a fixed 15 pixels.
			if ((SelectedIndex < 0)||(SelectedIndex >= m_items.Count))
				return new Size(proposedSize.Width, 15);

			Graphics g = this.CreateGraphics();
			// The horizontal wrap width is reduced by the horizontal margin sum and 10 more pixels,
			// and the measured size then grows by the whole margin.
			Size s = m_items[SelectedIndex].MeasureDoc(g, proposedSize.Width - this.Margin.Horizontal - 10);
			g.Dispose();
			
			// With a margin of 3 on each side, the wrap width is the proposed width less 16, and a
			// measured 50 x 20 becomes 56 x 26.
			s += this.Margin.Size;
			return s;
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// FlowComboBox2
			// 
			this.BackColor = System.Drawing.Color.White;
			this.Name = "FlowComboBox2";
			this.Size = new System.Drawing.Size(121, 46);
			this.Click += new System.EventHandler(this.FlowComboBox2_Click);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.FlowComboBox2_Paint);
			this.ResumeLayout(false);
		}
#endregion

		public int SelectedIndex
		{
			get
			{
				return m_SelectedIndex;
			}
			set
			{
				// Values at or beyond the item count are ignored, but negative values pass, so -1
				// clears the selection.
				if ((value != m_SelectedIndex)&&(value<m_items.Count))
				{
					m_SelectedIndex = value;
					this.OnSelectedIndexChanged();
					this.PerformLayout();
					this.Invalidate();
				}
			}
		}

		private void FlowComboBox2_Click(object sender, EventArgs e)
		{
			if (dlg == null)
				dlg = new FlowComboBoxDropDown();

			// The pop-up is not repositioned or refilled while it has focus.
			if (dlg.Focused == false)
			{
				dlg.SetData(m_items, this);
				Point pt = this.PointToScreen(new Point(0,this.Height));

				// The pop-up is shifted left or up to keep a 5-pixel gap from the working area's
				// right and bottom edges.
				if (pt.X + dlg.Width + 5 > SystemInformation.WorkingArea.Right)
				{
					pt.X = SystemInformation.WorkingArea.Right - dlg.Width - 5;
				}

				if (pt.Y + dlg.Height + 5 > SystemInformation.WorkingArea.Bottom)
				{
					pt.Y = SystemInformation.WorkingArea.Bottom - dlg.Height - 5;
				}

				dlg.Location = pt;
				dlg.BringToFront();

				dlg.Show();

				dlg.Activate();
			}
		}

		private void FlowComboBox2_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			using (SolidBrush brush = new SolidBrush(BackColor))
				e.Graphics.FillRectangle(brush, this.ClientRectangle);

			if (SelectedIndex >= 0 && SelectedIndex < m_items.Count) 
			{
				FlowLayoutDocument doc = m_items[SelectedIndex].doc;

				if (doc[0].Format == null)
					doc[0].Format = new CellFormat();

				e.Graphics.TranslateTransform(this.ClientRectangle.Left + this.Margin.Left, this.ClientRectangle.Top + this.Margin.Top);

				doc.Draw(e.Graphics);

				e.Graphics.TranslateTransform(-this.ClientRectangle.Left - this.Margin.Left, -this.ClientRectangle.Top - this.Margin.Top);
			}
		}
	} // FlowComboBox2
}
