/*
 * Binds a style value of type T to a RadioCollection. The constructor turns off AutoCheck on each
 * button present at that point and hooks its Paint and MouseClick events, so checking is handled
 * here. A click outside the marker checks only the clicked button and copies the collection's
 * check value into StyleData as a local value. The red marker sits on the first button, and
 * clicking it opens the style menu. Inherited values show in italic.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Evdavik.BaseCtrl;

namespace Evdavik.Styles
{
	/// <summary>
	/// Styler für eine RadioCollection
	/// </summary>
	public class RadioCollectionStyler<T> : BaseStyler
	{
		protected RadioCollection<T> m_owner;
		public RadioCollectionStyler(RadioCollection<T> owner)
		{
			m_owner = owner;
			if (m_owner.Buttons.Count != 0)
			{
				foreach (RadioButton rb in m_owner.Buttons)
				{
					// Without AutoCheck the buttons do not toggle themselves; button_MouseClick
					// sets Checked instead.
					rb.AutoCheck = false;
					rb.Paint += button_Paint;
					rb.MouseClick += button_MouseClick;
				}
			}
		}

		private void button_Paint(object sender, PaintEventArgs e)
		{
			// Only the first button gets the marker, matching InfoRegion, which is measured from
			// that button's width.
			if (sender.Equals(m_owner.Buttons.First()))
				using (Region info = InfoRegion)
					e.Graphics.FillRegion(Brushes.Red, info);
		}


		private void button_MouseClick(object sender, MouseEventArgs e)
		{
			bool hit;
			using (Region info = InfoRegion) hit = info.IsVisible(e.Location);
			if (hit)
			{
				ContextMenu cmenu = MyContextMenu;
				cmenu.MenuItems["SetDefaultValue"].Enabled = !m_data.stylevalue.inherited;
				cmenu.Show(sender as RadioButton, new Point(m_owner.Buttons.First().Size.Width, 0));
			}
			else
			{
				// With AutoCheck off, exclusive checking is done here, and the checked value is
				// written back to m_data.
				foreach (RadioButton rb in m_owner.Buttons) rb.Checked = rb.Equals(sender);
				m_data.Value = m_owner.check;
				if (m_data.stylevalue.inherited) m_data.stylevalue.inherited = false;
				UpdateFont();
			}
		}

		protected override Region InfoRegion
		{
			get
			{
				List<Point> pts = new List<Point>();
				pts.Add(new Point(m_owner.Buttons.First().Width - 7, 0));
				pts.Add(new Point(m_owner.Buttons.First().Width + 0, 0));
				pts.Add(new Point(m_owner.Buttons.First().Width, 7));
				using (GraphicsPath gp = new GraphicsPath())
				{
					gp.AddPolygon(pts.ToArray());
					return new Region(gp);
				}
			}
		}

		protected override Point MenuLocation => new Point(m_owner.Buttons.First().Size.Width, 0);

		protected override void UpdateFont()
		{
			FontStyle newstyle = m_data.stylevalue.inherited ? FontStyle.Italic : FontStyle.Regular;

			foreach (RadioButton rb in m_owner.Buttons)
				if (rb.Font.Style != newstyle) rb.Font = new Font(rb.Font, newstyle);
		}

		protected override void OnMouseClick(object sender, MouseEventArgs e)
		{
		}

		protected override void OnMouseMove(object sender, MouseEventArgs e)
		{
		}

		protected override void ShowContextMenu(Point location) => MyContextMenu.Show(m_owner.Buttons.First(), location);

		protected override void SetData(object value)
		{
			// Null maps to default(T), for example 0 for int or null for a reference type.
			if (value != null)
				m_owner.check = (T)value;
			else m_owner.check = default(T);
		}

		protected override void GetData(ref bool Cancel)
		{
			if (!m_data.Value.Equals(m_owner.check))
			{
				m_data.Value = m_owner.check;
				UpdateFont();
			}
		}
	}
}
