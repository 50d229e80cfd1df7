using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Styles
{
	/// <summary>
	/// A styler binds one control to one StyleData. It shows the value, writes user changes back
	/// and follows StyleChanged of the style class.
	/// </summary>
	public abstract class BaseStyler
	{
		/// <summary>
		/// Holds the style data.
		/// </summary>
		protected StyleData m_data;
		/// <summary>
		/// The display font must be updated, because Style was changed
		/// </summary>
		protected abstract void UpdateFont();

		/// <summary>
		/// Show setting context menu
		/// </summary>
		/// <param name="location">Reference location</param>
		protected abstract void ShowContextMenu(Point location);

		/// <summary>
		/// The user changed the displayed value. Retreive the new value.
		/// </summary>
		/// <param name="Cancel">True, value must be reset.</param>
		protected abstract void GetData(ref bool Cancel);

		/// <summary>
		/// The value was changed. Show the new value.
		/// </summary>
		/// <param name="value">Object containing the new value.</param>
		protected abstract void SetData(object value);

		/// <summary>
		/// The information region must be redrawn
		/// </summary>
		protected abstract Region InfoRegion { get; }

		/// <summary>
		/// Reference location of the menu
		/// </summary>
		protected abstract Point MenuLocation { get; }

		protected abstract void OnMouseMove(object sender, MouseEventArgs e);
		protected abstract void OnMouseClick(object sender, MouseEventArgs e);
		public BaseStyler()
		{
		}
		protected ContextMenu MyContextMenu
		{
			get
			{
				// A new menu is built on every get. Subclasses look items up by Name, so
				// "SetDefaultValue" and "DefaultSettings" must keep these names.
				ContextMenu cmenu = new System.Windows.Forms.ContextMenu();
				cmenu.MenuItems.Clear();
				// reset current inherited and set this style value
				MenuItem item = new System.Windows.Forms.MenuItem();
				item.Name = "SetDefaultValue";
				item.Text = "auf standard zurücksetzen";
				item.Click += SetDefaultValue;
				cmenu.MenuItems.Add(item);
				// reset all children styles
				item = new System.Windows.Forms.MenuItem();
				item.Name = "InheritValue";
				item.Text = "untergeordnete Styles löschen";
				item.Click += InheritValue;
				cmenu.MenuItems.Add(item);
				// "DefaultSettings" exists only for a value that is not inherited. AllValues must
				// then return at least one entry, because all[0] is read unconditionally.
				if (!m_data.stylevalue.inherited)
				{
					item = new System.Windows.Forms.MenuItem();
					item.Name = "DefaultSettings";
					var all = m_data.AllValues();
					item.Text = $"{all[0].Label} : \"{all[0].GetValue(m_data.style).Value}\" ";
					for (int i = 1; i < all.Count; i++)
					{
						MenuItem child = new System.Windows.Forms.MenuItem();
						child.Text = $"{all[i].Label} : \"{all[i].GetValue(m_data.style).Value}\" ";
						item.MenuItems.Add(child);
					}
					cmenu.MenuItems.Add(item);
				}

				return cmenu;
			}
		}

		/// <summary>
		/// Sets up owner control
		/// </summary>
		/// <param name="sd">A reference to a StyleData instance</param>
		public virtual void SetStyle(StyleData sd)
		{
			// null is rejected before the previous style class is unhooked, so the old binding
			// stays intact.
			if (sd == null) throw new ArgumentNullException(@"SetStyle.sd");
			// Unhooking the old class keeps a rebound styler from reacting to changes in the data
			// it no longer shows.
			if (m_data != null) m_data.styleclass.StyleChanged -= styleclass_StyleChanged;
			m_data = sd;

			m_data.styleclass.StyleChanged += new StyleChangedHandler(styleclass_StyleChanged);
			UpdateFont();
			SetData(m_data.Value);
		}
		private void styleclass_StyleChanged(IStyleClass sender, Style style)
		{
			// StyleChanged fires for any style in the class. Only changes to this styler's key are
			// taken over.
			if (style.key == m_data.style.key)
			{
				StyleValue sv = sender.GetExtendedValue(style);
				m_data.stylevalue.inherited = sv.inherited;
				m_data.stylevalue.Value = sv.Value;
				UpdateFont();
				SetData(m_data.Value);
			}
		}

		private void SetDefaultValue(object sender, EventArgs e)
		{
			// Only the font is refreshed here; SetData is not called.
			m_data.styleclass[m_data.style] = null;
			m_data.stylevalue.inherited = true;
			UpdateFont();
		}

		protected void InheritValue(object sender, EventArgs e)
		{
			InheritValueRecursiv(m_data.styleclass.Owner);
		}

		virtual protected Cursor DefaultCursor { get { return Cursors.Default; } }

		/// <summary>
		/// Clears this style depth-first in every descendant found through GetChilds. A null child
		/// list ends that branch, and the owner's own value is left as it is.
		/// </summary>
		protected void InheritValueRecursiv(IStyledObject tpoChilds)
		{
			IEnumerable<IStyledObject> tpoChildrens = tpoChilds.GetChilds();
			if (tpoChildrens == null) return;

			foreach (IStyledObject tpo in tpoChildrens)
			{
				tpo.GetStyle()[m_data.style] = null;
				InheritValueRecursiv(tpo);
			}
		}
		protected void OnPaint(object sender, PaintEventArgs e)
		{
			using (Region info = InfoRegion)
				e.Graphics.FillRegion(System.Drawing.Brushes.Red, info);
		}
	}
}
