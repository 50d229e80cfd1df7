/*
 * Colour field that draws its colour, or a dashed frame when it has none, and lets a click choose
 * a colour in the colour dialog. Through IStyleControl it reads and writes the entry named by
 * PropertyName in a style dictionary. Every real change of Color raises ValueModified, including
 * changes made by SetSelectedValue.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Styles;

namespace Evdavik.StyleEditor
{
	/// <summary>
	/// Colour field of the style panels: shows the colour (empty = no own value) and lets the user pick one with the colour dialog.
	/// </summary>
	public class ColorPicker : UserControl, IStyleControl
	{
		public String PropertyName;
		public event EventHandler ValueModified;
		/// <summary>
		/// Color.Empty means the style has no own value here.
		/// </summary>
		Color m_color = Color.Empty;

		public ColorPicker()
		{
			SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
			Cursor = Cursors.Hand;
		}

		public Color Color
		{
			get => m_color;
			set
			{
				// An unchanged value neither repaints nor raises ValueModified.
				if (m_color == value) return;
				m_color = value;
				Invalidate();
				ValueModified?.Invoke(this, EventArgs.Empty);
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// The swatch is inset by 2 pixels so its border stays inside the control.
			Rectangle r = new Rectangle(2, 2, Width - 5, Height - 5);
			if (m_color.IsEmpty)
				ControlPaint.DrawBorder(e.Graphics, r, SystemColors.GrayText, ButtonBorderStyle.Dashed);
			else
			{
				using (Brush b = new SolidBrush(m_color)) e.Graphics.FillRectangle(b, r);
				e.Graphics.DrawRectangle(Pens.Black, r);
			}
		}

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			// When no colour is set, the dialog starts at black.
			using (ColorDialog dlg = new ColorDialog { Color = m_color.IsEmpty ? Color.Black : m_color, FullOpen = true })
				if (dlg.ShowDialog(this) == DialogResult.OK) Color = dlg.Color;
		}

		void IStyleControl.SetSelectedValue(IDictionary<String, StyleValue> content)
		{
			if (String.IsNullOrEmpty(PropertyName))
				throw new System.Data.InvalidConstraintException(String.Format("PropertyName of {0} not set", this.Name));
			// A missing entry or a value that is not a Color clears the field.
			Color = content.TryGetValue(PropertyName, out StyleValue styleValue) && styleValue.Value is Color c ? c : Color.Empty;
		}

		void IStyleControl.GetSelectedValue(IDictionary<String, StyleValue> content)
		{
			if (String.IsNullOrEmpty(PropertyName))
				throw new System.Data.InvalidConstraintException(String.Format("PropertyName of {0} not set", this.Name));
			// The dictionary must already hold an entry for PropertyName, because the indexer does
			// not add one; an empty colour is written as null.
			content[PropertyName].Value = m_color.IsEmpty ? null : (object)m_color;
		}
	}
}
