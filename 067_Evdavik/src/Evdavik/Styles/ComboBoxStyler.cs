/*
 * Binds a style value to a StyledComboBox. A committed selection is stored directly in StyleData
 * and marked as set locally. Validating calls GetData, which stores the selected item when it
 * differs and refreshes the font. The red marker is drawn through the box's InternalPaint event
 * instead of Paint, and clicking it opens the style context menu.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Evdavik.Styles
{
	/// <summary>
	/// Styles a combobox.
	/// </summary>
	public class ComboBoxStyler : ControlStyler
	{
		public ComboBoxStyler(Control owner) : base(owner)
		{
			if (!(m_owner is StyledComboBox)) throw new System.InvalidOperationException("Owner is no StyledComboBox");
			owner.Validating += owner_Validating;
			(owner as StyledComboBox).SelectionChangeCommitted += ComboBoxStyler_SelectionChangeCommitted;
			(m_owner as StyledComboBox).InternalPaint += OnPaint;
		}

		private void ComboBoxStyler_SelectionChangeCommitted(object sender, EventArgs e)
		{
			m_data.stylevalue.inherited = false;
			m_data.Value = (m_owner as StyledComboBox).SelectedItem;
			m_data.stylevalue.inherited = false;
		}

		private void owner_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// GetData takes a ref bool, so the event's Cancel flag is copied in and then written
			// back.
			bool tmp = e.Cancel;
			GetData(ref tmp);
			e.Cancel = tmp;
		}

		protected override Region InfoRegion
		{
			get
			{
				List<Point> pts = new List<Point>();
				// A triangle 7 px wide along the top edge, ending 16 px left of the right edge and
				// reaching 7 px down.
				pts.Add(new Point(m_owner.Width - 23, 0));
				pts.Add(new Point(m_owner.Width - 16, 0));
				pts.Add(new Point(m_owner.Width - 16, 7));
				using (GraphicsPath gp = new GraphicsPath())
				{
					gp.AddPolygon(pts.ToArray());
					return new Region(gp);
				}
			}
		}

		protected override Point MenuLocation => new Point(m_owner.Width, 0);

		protected override void OnMouseClick(object sender, MouseEventArgs e)
		{
			using (Region info = InfoRegion)
				if (info.IsVisible(e.Location)) MyContextMenu.Show(m_owner, MenuLocation);
		}
		protected override void SetData(object value)
		{
			// A null value selects the first entry, so the list needs at least one item.
			if (value != null)
				(m_owner as StyledComboBox).SelectedItem = value;
			else (m_owner as StyledComboBox).SelectedIndex = 0;
		}

		protected override void GetData(ref bool Cancel)
		{
			if (m_data.Value != (m_owner as StyledComboBox).SelectedItem)
			{
				m_data.Value = (m_owner as StyledComboBox).SelectedItem;
				UpdateFont();
			}
		}
	}
}
