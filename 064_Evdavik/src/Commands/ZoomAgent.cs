/*
 * Connects zoom commands, toolbar controls and one IZoomable target. The constructor registers
 * fixed zoom levels and zoom factors with CommandAgent.Main, plus save and organize commands for
 * named areas. The control properties attach their handlers as controls are assigned. Setting
 * ZoomTarget enables the numeric commands and keeps a combo box showing the target's zoom. Typed
 * entries are parsed as percentages and clamped to m_minvalue..m_maxvalue, and the drop-down menus
 * are refilled with one entry per named area each time they open. Zoom actions have no effect
 * while no target is set.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Evdavik.Drawing.Render;

namespace Evdavik.Commands
{
	/// <summary>
	/// View zoom commands
	/// </summary>
	public partial class ZoomAgent
	{
		/// <summary>
		/// das Zeil-Objekt
		/// </summary>
		protected IZoomable m_target;

		/// <summary>
		/// Flag für laufende Zoom-Operation
		/// </summary>
		protected bool m_setting;  // needed to avoid setting when change arises internally

		public ZoomAgent()
		{
			#region numeric zoom commands

			m_setting = false;
			// Each command gets its own ZoomHandler holding a fixed value, so "Zoom150" is bound
			// to ZoomTo with 1.5 and "ZoomIn2" to ZoomIn with 2.
			ZoomHandler<float>.ZoomDelegate zoom_to = ZoomTo;
			foreach ( KeyValuePair<string, float> i in m_ZoomToCommands )
				CommandAgent.Main.SetCommand ( i.Key, new ZoomHandler<float> ( zoom_to, i.Value ).Handler () );

			ZoomHandler<float>.ZoomDelegate zoom_in = ZoomIn;
			foreach ( KeyValuePair<string, float> i in m_ZoomInCommands )
				CommandAgent.Main.SetCommand ( i.Key, new ZoomHandler<float> ( zoom_in, i.Value ).Handler () );

			#endregion
			#region toolStripZoomSaveAs
			CommandAgent.Main.SetCommand("ZoomSaveAs", toolStripZoomSaveAs_Click);
			#endregion
			#region toolStripZoomOrganize
			CommandAgent.Main.SetCommand("ZoomOrganize", toolStripZoomOrganize_Click);
			#endregion
		}

		#region OnZoomChanged

		/// <summary>
		/// Mirrors the target's zoom into the combo box, except while m_setting is true during a
		/// typed entry.
		/// </summary>
		protected void OnZoomChanged(object sender, EventArgs e)
		{
			if (m_target != null && m_combobox != null && !m_setting)
				m_combobox.Text = FormatZoom(m_target.Zoom);
		}

		#endregion
		#region ZoomTarget
		public IZoomable ZoomTarget
		{
			get
			{
				return m_target;
			}
			set
			{
				// Unsubscribing before the target is replaced stops the old target's ZoomChanged
				// from reaching this agent. The numeric commands are enabled only while a target
				// is set.
				if (m_target != value)
				{
					if (m_target != null)
						m_target.ZoomChanged -= OnZoomChanged;

					m_target = value;

					bool enabled = m_target != null;
					foreach(KeyValuePair<string, float> i in m_ZoomToCommands)
						CommandAgent.Main[i.Key].Enabled = enabled;
					foreach (KeyValuePair<string, float> i in m_ZoomInCommands)
						CommandAgent.Main[i.Key].Enabled = enabled;

					if (enabled && m_combobox != null)
						m_combobox.Text = FormatZoom(m_target.Zoom);

					if (m_target != null)
						m_target.ZoomChanged += OnZoomChanged;
				}
			}
		}

		#endregion
		#region FillComboBox
		/// <summary>
		/// Stores the combo box so that later zoom changes update its text, and lists each fixed
		/// zoom level as text such as 150%.
		/// </summary>
		public void FillComboBox(ToolStripComboBox zoom)
		{
			m_combobox = zoom;
			foreach (KeyValuePair<string, float> i in m_ZoomToCommands )
				zoom.Items.Add ( FormatZoom ( i.Value ) );
			zoom.SelectedIndexChanged += OnSelectedIndexChanged;
			zoom.KeyDown += toolZoomBox_KeyDown;
		}

		#endregion
		#region OnSelectedIndexChanged
		/// <summary>
		/// The selected index is used directly as an index into m_ZoomToCommands, which assumes the
		/// combo box items were added in that order by FillComboBox. Index -1 (no selection) is
		/// ignored.
		/// </summary>
		protected void OnSelectedIndexChanged(object sender, EventArgs e)
		{
			if (((ToolStripComboBox)sender).SelectedIndex >= 0)
				ZoomTo(m_ZoomToCommands[((ToolStripComboBox)sender).SelectedIndex].Value);
		}
		#endregion

		#region ZoomIn, ZoomTo

		/// <summary>
		/// Multiplies the current zoom, so a factor of 0.5 halves it.
		/// </summary>
		private void ZoomIn(float param)
		{
			if (m_target != null)
				m_target.Zoom *= param;
		}

		private void ZoomTo(float param)
		{
			if (m_target != null)
				m_target.Zoom = param;
		}

		private void ZoomToName(string param)
		{
			if (m_target != null)
				m_target.ZoomTo(param);
		}

		#endregion

		#region toolStripZoomSaveAs_Click

		private void toolStripZoomSaveAs_Click(object sender, EventArgs e)
		{
			if (m_target != null)
			{
				// An empty name or a cancelled dialog saves nothing. Otherwise the target's
				// current area is given the name and passed to SaveArea.
				using (ZoomSaveAs zsa = new ZoomSaveAs())
				if (zsa.ShowDialog() == DialogResult.OK
					&& !string.IsNullOrEmpty(zsa.NameBox.Text))
				{
					ZoomArea area = m_target.CurrentArea;
					area.Name = zsa.NameBox.Text;
					m_target.SaveArea(area);
				}
			}
		}

		#endregion
		#region toolStripZoomOrganize_Click

		private void toolStripZoomOrganize_Click(object sender, EventArgs e)
		{
			if (m_target != null && m_target.NamedAreas != null)
			{
				// The dialog receives the current names and hands them back in zo.things. On OK
				// the named areas are reordered to match, and any name left out drops its area.
				using (ZoomOrganize zo = new ZoomOrganize())
				{
					zo.things = m_target.NamedAreas.Names;
					if(zo.ShowDialog() == DialogResult.OK)
						m_target.NamedAreas.SortAndDelete(zo.things);
				}
			}
		}

		#endregion

		#region toolStripZoomHome_Click

		/// <summary>
		/// Zooms the target to the named area "Home".
		/// </summary>
		private void toolStripZoomHome_Click(object sender, EventArgs e)
		{
			if (m_target != null)
				m_target.ZoomTo("Home");
		}


		#endregion
		#region toolZoomCustom_KeyDown

		/// <summary>
		/// On Enter, hides the split button's drop-down and applies the typed percentage. The key
		/// is marked handled even if parsing fails.
		/// </summary>
		private void toolZoomCustom_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Enter)
			{
				ZoomButton.HideDropDown();
				string s = ZoomCustom.Text.Trim();
				if (s.Length > 0)
				{
					// cut off any extra characters which are not digits
					int i = 0;
					for (; i < s.Length; i++)
						if (!System.Char.IsDigit(s[i]))
						{
							s = s.Substring(0, i);
							break;
						}
					
					float zoom;
					if (ParseZoom(s, out zoom) && m_target != null)
					{
						// The result is clamped to 0.1..4 by default, so 250 gives 2.5 and 5 gives
						// 0.05, which is raised to 0.1. m_setting keeps OnZoomChanged from
						// rewriting the combo box while the zoom is set.
						m_setting = true;
						m_target.Zoom = Math.Min(m_maxvalue, Math.Max(m_minvalue, zoom));
						m_setting = false;
					}
				}
				e.SuppressKeyPress = true;
				e.Handled = true;
			}
		}
		#endregion
		#region toolZoomBox_KeyDown

		/// <summary>
		/// Uses the same digit cut, parsing and clamping as toolZoomCustom_KeyDown, but reads the
		/// combo box's own text.
		/// </summary>
		private void toolZoomBox_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Enter)
			{
				string s = ((ToolStripComboBox)sender).Text.Trim();
				if (s.Length > 0)
				{
					// cut off any extra characters which are not digits
					int i = 0;
					for (; i < s.Length; i++)
						if (!System.Char.IsDigit(s[i]))
						{
							s = s.Substring(0, i);
							break;
						}

					float zoom;
					if (ParseZoom(s, out zoom) && m_target != null)
					{
						// With m_setting raised, the ZoomChanged caused by this assignment leaves
						// the user's text in the combo box as typed.
						m_setting = true;
						m_target.Zoom = Math.Min(m_maxvalue, Math.Max(m_minvalue, zoom));
						m_setting = false;
					}
				}
				e.SuppressKeyPress = true;
				e.Handled = true;
			}
		}
		#endregion
		#region toolZoomMenu_ButtonClick

		/// <summary>
		/// Clicking the main part of the split button halves the zoom, for example from 100% to
		/// 50%.
		/// </summary>
		private void toolZoomMenu_ButtonClick(object sender, EventArgs e)
		{
			if (m_target != null)
				m_target.Zoom /= 2f;
		}
		#endregion
		#region toolZoomMenu_DropDownOpening

		/// <summary>
		/// Refreshes the custom box with the current zoom and rebuilds the ZoomNamed submenu. The
		/// submenu is disabled when the target has no named areas or an empty list.
		/// </summary>
		private void toolZoomMenu_DropDownOpening(object sender, EventArgs e)
		{
			if (m_target != null)
			{
				ZoomCustom.Text = FormatZoom(m_target.Zoom);
				if (ZoomNamed != null)
				{
					ZoomNamed.DropDownItems.Clear();
					// m_NamedZoomHandler is shared with toolZoomNamed_DropDownOpening and is
					// emptied on each rebuild, then refilled with one handler per area.
					if (m_NamedZoomHandler != null)
						m_NamedZoomHandler.Clear();
					else
						m_NamedZoomHandler = new List<ZoomHandler<string>> ();
					if (m_target.NamedAreas == null)
					{
						ZoomNamed.Enabled = false;
						return;
					}
					ZoomArea[] areas = m_target.NamedAreas.Areas;
					if (areas == null || areas.Length == 0)
					{
						ZoomNamed.Enabled = false;
						return;
					}
					ZoomNamed.Enabled = true;
					ZoomHandler<string>.ZoomDelegate handler = ZoomToName;

					ToolStripMenuItem item;
					ZoomHandler<string> i;
					foreach (ZoomArea z in areas)
					{
						// Each item's Click is wired to a handler built from ZoomToName and that
						// area's name.
						item = new ToolStripMenuItem(z.Name);
						i = new ZoomHandler<string>(handler, z.Name);
						m_NamedZoomHandler.Add(i);
						item.Click += i.Handler();
						ZoomNamed.DropDownItems.Add(item);
					}
				}
			}
		}
		#endregion
		#region toolZoomNamed_DropDownOpening

		/// <summary>
		/// Rebuilds the named entries after the three fixed items of ZoomGoToButton. Items 1 and 2
		/// are shown only when at least one named area exists.
		/// </summary>
		private void toolZoomNamed_DropDownOpening(object sender, EventArgs e)
		{
			if (m_target != null && m_target.NamedAreas != null)
			{
				// remove all but first three menu choices which are permanent
				while (ZoomGoToButton.DropDownItems.Count > 3)
					ZoomGoToButton.DropDownItems.RemoveAt(3);
				if (m_NamedZoomHandler != null)
					m_NamedZoomHandler.Clear();
				else
					m_NamedZoomHandler = new List<ZoomHandler<string>> ();
				ZoomGoToButton.DropDownItems[1].Visible = m_target.NamedAreas.Areas != null && m_target.NamedAreas.Areas.Length > 0;
				ZoomGoToButton.DropDownItems[2].Visible = m_target.NamedAreas.Areas != null && m_target.NamedAreas.Areas.Length > 0;
				ZoomArea[] areas = m_target.NamedAreas.Areas;
				if (areas != null && areas.Length > 0)
				{
					ZoomHandler<string>.ZoomDelegate handler = ZoomToName;

					ToolStripMenuItem item;
					ZoomHandler<string> i;
					foreach (ZoomArea z in areas)
					{
						item = new ToolStripMenuItem(z.Name);
						i = new ZoomHandler<string>(handler, z.Name);
						m_NamedZoomHandler.Add(i);
						item.Click += i.Handler();
						ZoomGoToButton.DropDownItems.Add(item);
					}
				}
			}
		}
		#endregion

		#region member

		public partial class ZoomHandler<T>
		{
			/// <summary>
			/// ZoomHandler pairs a callback with one fixed argument. Handler returns its Click
			/// method as an EventHandler for menu items and commands.
			/// </summary>
			public delegate void ZoomDelegate(T param);

			public ZoomHandler(ZoomDelegate function, T param)
			{
				m_function = function;
				m_param = param;
			}

			public EventHandler Handler()
			{
				return Click;
			}
			protected ZoomDelegate m_function;
			protected T m_param;
		}

		protected float m_minvalue = 0.1f;
		protected float m_maxvalue = 4f;

		/// <summary>
		/// Reads text as a percentage and divides by 100, so "150" yields 1.5. Returns false and
		/// leaves zoom at 0 when the text is not a number.
		/// </summary>
		public virtual bool ParseZoom(string text, out float zoom)
		{
			if (float.TryParse(text, out zoom))
			{
				zoom = zoom / 100;
				return true;
			}
			return false;
		}

		/// <summary>
		/// The "0%" format multiplies by 100 and rounds, so 1.5 shows as "150%".
		/// </summary>
		public virtual string FormatZoom(float zoom)
		{
			return zoom.ToString("0%");
		}

		#region commands within current class

		/// <summary>
		/// Fixed zoom levels. Their order is also the combo box order that OnSelectedIndexChanged
		/// relies on.
		/// </summary>
		protected static KeyValuePair<string, float>[] m_ZoomToCommands = new KeyValuePair<string, float>[] {
				new KeyValuePair<string, float>("Zoom1", 0.01f),
				new KeyValuePair<string, float>("Zoom10", 0.1f),
				new KeyValuePair<string, float>("Zoom25", 0.25f),
				new KeyValuePair<string, float>("Zoom50", 0.5f),
				new KeyValuePair<string, float>("Zoom75", 0.75f),
				new KeyValuePair<string, float>("Zoom100", 1f),
				new KeyValuePair<string, float>("Zoom150", 1.5f),
				new KeyValuePair<string, float>("Zoom200", 2f),
				new KeyValuePair<string, float>("Zoom300", 3f),
				new KeyValuePair<string, float>("Zoom400", 4f),
        };

		/// <summary>
		/// Relative factors applied by ZoomIn.
		/// </summary>
		protected static KeyValuePair<string, float>[] m_ZoomInCommands = new KeyValuePair<string, float>[] {
				new KeyValuePair<string, float>("ZoomIn2", 2f),
				new KeyValuePair<string, float>("ZoomOut2", 0.5f),
        };

		#endregion


		public ToolStripMenuItem ZoomNamed { get; set; }
		public ToolStripMenuItem ZoomPageWidth { get; set; }
		public ToolStripMenuItem ZoomWholeWidth { get; set; }

		/// <summary>
		/// Zoom-Zahl direkt eingeben. z.B. 123
		/// </summary>
		public ToolStripTextBox ZoomCustom
		{
			get
			{
				return m_ZoomCustom;
			}
			// Moves the KeyDown handler from the previous text box to the new one; assigning null
			// just detaches it.
			set
			{
				if (m_ZoomCustom != null)
					m_ZoomCustom.KeyDown -= toolZoomCustom_KeyDown;
				m_ZoomCustom = value;
				if (m_ZoomCustom != null)
					m_ZoomCustom.KeyDown += toolZoomCustom_KeyDown;
			}
		}
		protected ToolStripTextBox m_ZoomCustom;

		/// <summary>
		/// Anzeige auf Gesamtansicht skalieren
		/// </summary>
		public ToolStripButton ZoomHome
		{
			get
			{
				return m_ZoomHome;
			}
			set
			{
				if (m_ZoomHome != null)
					m_ZoomHome.Click -= toolStripZoomHome_Click;
				m_ZoomHome = value;
				if (m_ZoomHome != null)
					m_ZoomHome.Click += toolStripZoomHome_Click;
			}
		}
		protected ToolStripButton m_ZoomHome;

		/// <summary>
		/// Hauptmenu "Verkleinern", die eigentlichen Zoom-Befehle sind im Untermenu gespeichert, das auch zur Laufzeit befüllt wird (_DropDownOpening)
		/// </summary>
		public ToolStripSplitButton ZoomButton
		{
			get
			{
				return m_ZoomButton;
			}
			// The split button's click halves the zoom, and opening its drop-down rebuilds the
			// named-area submenu.
			set
			{
				if (m_ZoomButton != null)
				{
					m_ZoomButton.ButtonClick -= toolZoomMenu_ButtonClick;
					m_ZoomButton.DropDownOpening -= toolZoomMenu_DropDownOpening;
				}
				m_ZoomButton = value;
				if (m_ZoomButton != null)
				{
					m_ZoomButton.ButtonClick += toolZoomMenu_ButtonClick;
					m_ZoomButton.DropDownOpening += toolZoomMenu_DropDownOpening;
				}
			}
		}
		protected ToolStripSplitButton m_ZoomButton;

		/// <summary>
		/// Submenu von Gehe. Hier sind die Commands gespeichert, die zur Laufzeit befüllt werden (_DropDownOpening)
		/// </summary>
		public ToolStripDropDownButton ZoomGoToButton
		{
			get
			{
				return m_ZoomGoToButton;
			}
			set
			{
				if (m_ZoomGoToButton != null)
					m_ZoomGoToButton.DropDownOpening -= toolZoomNamed_DropDownOpening;
				m_ZoomGoToButton = value;
				if (m_ZoomGoToButton != null)
					m_ZoomGoToButton.DropDownOpening += toolZoomNamed_DropDownOpening;
			}
		}

		protected ToolStripDropDownButton m_ZoomGoToButton;

		// register
		protected ToolStripComboBox m_combobox;
		/// <summary>
		/// Handlers created for the current named-area menu entries.
		/// </summary>
		private List<ZoomHandler<string>> m_NamedZoomHandler;
		#endregion
	}
}
