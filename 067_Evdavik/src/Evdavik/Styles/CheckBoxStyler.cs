/*
 * Binds a bool style value to a CheckBox. SetData writes the value into Checked. GetData writes a
 * changed Checked state back through StyleData and refreshes the font. The owner's Paint event
 * runs the base OnPaint, which fills InfoRegion red. A click inside that region opens the style
 * context menu at the control's right edge.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Evdavik.Styles
{
	/// <summary>
	/// Styles a checkbox
	/// <remarks>
	/// The owner <see cref="CheckBox"/> must have ownerdraw property set to true.
	/// </remarks>
	/// </summary>
	public class CheckBoxStyler : ControlStyler
	{
		public CheckBoxStyler(Control owner) : base(owner)
		{
			if (!(owner is CheckBox)) throw new System.InvalidOperationException("owner of CheckBoxStyler is no Checkbox");
			owner.Paint += OnPaint;
		}

		protected override Region InfoRegion
		{
			get
			{
				List<Point> pts = new List<Point>();
				// A triangle with 7-pixel legs along the top and right edges, with its corner at
				// (Width, 0). Each call returns a new Region, which callers dispose.
				pts.Add(new Point(m_owner.Width - 7, 0));
				pts.Add(new Point(m_owner.Width + 0, 0));
				pts.Add(new Point(m_owner.Width, 7));
				using (GraphicsPath gp = new GraphicsPath())
				{
					gp.AddPolygon(pts.ToArray());
					return new Region(gp);
				}
			}
		}

		protected override void SetData(object value)
		{
			if (m_data.Value.GetType() == typeof(bool)) (m_owner as CheckBox).Checked = (bool)value;
		}

		protected override void GetData(ref bool Cancel)
		{
			if ((bool)m_data.Value != (m_owner as CheckBox).Checked)
			{
				m_data.Value = (m_owner as CheckBox).Checked;
				UpdateFont();
			}
		}


		protected override Point MenuLocation => new Point(m_owner.Width, 0);

		protected override void OnMouseClick(object sender, MouseEventArgs e)
		{
			bool hit;
			using (Region info = InfoRegion) hit = info.IsVisible(e.Location);
			if (hit)
			{
				(m_owner as CheckBox).Checked = !((m_owner as CheckBox).Checked);
				ContextMenu cmenu = MyContextMenu;
				// Resetting to the default is only enabled while the value is set on this style
				// rather than inherited.
				cmenu.MenuItems["SetDefaultValue"].Enabled = !m_data.stylevalue.inherited;
				cmenu.MenuItems["DefaultSettings"].Visible = m_data.stylevalue.inherited;
				cmenu.Show(m_owner, MenuLocation);
			}
		}
	}

}
