/*
 * Runs an owner-drawn drop-down list whose items are FlowLayoutDocument objects. Each item is
 * measured by resetting its document and laying it out 40 pixels narrower than MaximumSize. Each
 * item is drawn by shifting the graphics to the item bounds before drawing the document. The
 * control's height follows the selected item's measured height. Changing MaximumSize re-measures
 * the items through RefreshItems. With DynamicDropDownHeight on, a size change sums the first item
 * heights into DropDownHeight.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.FlowLayoutDoc {
	public class FlowComboBox : ComboBox
	{
		protected bool m_DynamicDropDownHeight = false;

		public FlowComboBox()
			: base()
		{
			InitializeComponent();

			// Set after InitializeComponent, so IntegralHeight true replaces the designer's false;
			// the variable draw mode makes OnMeasureItem run per item.
			DrawMode = DrawMode.OwnerDrawVariable;
			DropDownStyle = ComboBoxStyle.DropDownList;
			IntegralHeight = true;
			this.AutoSize = true;

			// A width of 100 gives DoMeasureItem a wrap width of 60; a height of 0 leaves the
			// height unlimited.
			MaximumSize = new Size(100, 0);
		}

		protected override void OnMeasureItem(MeasureItemEventArgs e)
		{
			if (e.Index >= 0 && e.Index < Items.Count)
			{
				Size sz = DoMeasureItem(e.Index, e.Graphics);
				e.ItemHeight = sz.Height;
				e.ItemWidth = sz.Width;
			}
		}

		protected Size DoMeasureItem(int index, Graphics g)
		{
			// Every item must be a FlowLayoutDocument, or this cast throws.
			FlowLayoutDocument doc = (FlowLayoutDocument)Items[index];

			doc.Reset();
			doc.Layout(new FlowLayout(g, MaximumSize.Width - 40, false));

			// Only the first element's size counts, rounded up, so 42.3 x 17.1 becomes 43 x 18.
			return new Size((int)Math.Ceiling(doc[0].Size.Width), (int)Math.Ceiling(doc[0].Size.Height));
		}

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			e.DrawBackground();

			if (e.Index >= 0 && e.Index < Items.Count)
			{
				FlowLayoutDocument doc = (FlowLayoutDocument)Items[e.Index];

				if (doc[0].Format == null)
					doc[0].Format = new CellFormat();

				// The colour is written into the document's own format, so it stays until the next
				// draw.
				doc[0].Format.textcolor = (e.State & DrawItemState.Selected) != 0 ? Color.White : Color.Black;

				e.Graphics.TranslateTransform(e.Bounds.Left, e.Bounds.Top);

				doc.Draw(e.Graphics);

				// The shift is undone before DrawFocusRectangle, so the rectangle is not offset.
				e.Graphics.TranslateTransform(-e.Bounds.Left, -e.Bounds.Top);
			}
			e.DrawFocusRectangle();
		}

		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			base.OnSelectedIndexChanged(e);
			
			if (SelectedIndex >= 0)
			{
				int height = GetItemHeight(SelectedIndex);
				ItemHeight = height;
				Height = height + 6;
				if (Parent != null)
					Parent.PerformLayout(this, "Bounds");
			}
			else
			{
        // With no selection, a fixed 19-pixel item height makes the control 25 pixels high.
        ItemHeight = 19;
				Height = ItemHeight + 6;
				if (Parent != null)
					Parent.PerformLayout(this, "Bounds");
			}
		}

		public override Size MaximumSize
		{
			get
			{
				return base.MaximumSize;
			}
			set
			{
				// An equal value is ignored, so the items are not measured again.
				if (!MaximumSize.Equals(value))
				{
					base.MaximumSize = value;
					RefreshItems();
				}
			}
		}

		public override System.Drawing.Size GetPreferredSize(System.Drawing.Size proposedSize)
		{
			if (SelectedIndex < 0)
				return new Size(proposedSize.Width, base.GetPreferredSize(proposedSize).Height);
			else
				return new Size(proposedSize.Width, GetItemHeight(SelectedIndex));
		}

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();

			DrawMode = DrawMode.OwnerDrawVariable;
			DropDownHeight = 300;
			IntegralHeight = false;
			ItemHeight = 40;
			Size = new System.Drawing.Size(121, 46);
			SizeChanged += new System.EventHandler(FlowComboBox_SizeChanged);
			DropDown += new System.EventHandler(FlowComboBox_DropDown);
			this.ResumeLayout(false);
		}
		#endregion

		public bool DynamicDropDownHeight
		{
			get
			{
				return m_DynamicDropDownHeight;
			}
			set
			{
				m_DynamicDropDownHeight = value;
			}
		}

		private void FlowComboBox_DropDown(object sender, EventArgs e)
		{
		}

		private void FlowComboBox_SizeChanged(object sender, EventArgs e)
		{
			if (m_DynamicDropDownHeight)
			{
				int dropDownHeight = 0;

				// The loop counts at most MaxDropDownItems items: three items of 20 pixels give
				// 60, and an empty list falls back to 300.
				for (int index = 0; index < MaxDropDownItems && index < Items.Count; index += 1)
				{
					dropDownHeight += GetItemHeight(index);
				}

				DropDownHeight = dropDownHeight > 0 ? dropDownHeight : 300;
			}
		}
	} // FlowComboBox
}
