/*
 * Connects toolbar controls, menu items and named application commands to one zoomable view at a
 * time. The constructor registers fixed-zoom and relative-zoom commands with CommandAgent.Main.
 * ZoomTarget attaches a view, enables those commands and subscribes to its ZoomChanged so the
 * combo box text follows the view. Each control property hooks its events when assigned and
 * unhooks the previous control, and the drop-down handlers rebuild the named-area menu items every
 * time they open. Typed percentages go through a digit filter, ParseZoom and clamping to
 * m_minvalue..m_maxvalue, while m_setting keeps OnZoomChanged from overwriting the text during
 * that write.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Evdavik.Basics;

namespace Evdavik.Commands
{
    public class ZoomAgent
    {
        /// <summary>
        /// The view every command acts on; while null, the registered commands are disabled and the
        /// zoom handlers do nothing.
        /// </summary>
        protected IZoomable m_target;
        /// <summary>
        /// To prevent valuechanging top level actions while setting internally
        /// </summary>
        protected bool m_setting;

        /// <summary>
        /// Menu item whose submenu toolZoomMenu_DropDownOpening fills with one entry per named
        /// area; assigning it hooks no events.
        /// </summary>
        private ToolStripMenuItem m_ZoomNamed;

        public ToolStripMenuItem ZoomNamed
        {
            get { return m_ZoomNamed; }
            set { m_ZoomNamed = value; }
        }

        private ToolStripMenuItem m_ZoomPageWidth;

        public ToolStripMenuItem ZoomPageWidth
        {
            get { return m_ZoomPageWidth; }
            set { m_ZoomPageWidth = value; }
        }

        private ToolStripMenuItem m_ZoomWholeWidth;

        public ToolStripMenuItem ZoomWholeWidth
        {
            get { return m_ZoomWholeWidth; }
            set { m_ZoomWholeWidth = value; }
        }

        private ToolStripTextBox m_ZoomCustom;

        /// <summary>
        /// Assigning unhooks KeyDown from the previous box before hooking the new one, so a
        /// replaced box no longer sets the zoom; the removal works because delegates to the same
        /// method on the same instance compare equal.
        /// </summary>
        public ToolStripTextBox ZoomCustom
        {
            get { return m_ZoomCustom; }
            set
            {
                if (m_ZoomCustom != null)
                {
                    m_ZoomCustom.KeyDown -= new KeyEventHandler(this.toolZoomCustom_KeyDown);
                }
                m_ZoomCustom = value;
                if (m_ZoomCustom != null)
                {
                    m_ZoomCustom.KeyDown += new KeyEventHandler(this.toolZoomCustom_KeyDown);
                }
            }
        }

        private ToolStripButton m_ZoomHome;

        /// <summary>
        /// Clicking this button zooms the target to the area named "Home" through IZoomable.ZoomTo.
        /// </summary>
        public ToolStripButton ZoomHome
        {
            get { return m_ZoomHome; }
            set
            {
                if (m_ZoomHome != null)
                {
                    m_ZoomHome.Click -= new EventHandler(this.toolStripZoomHome_Click);
                }
                m_ZoomHome = value;
                if (m_ZoomHome != null)
                {
                    value.Click += new EventHandler(this.toolStripZoomHome_Click);
                }
            }
        }

        private ToolStripSplitButton m_ZoomButton;

        /// <summary>
        /// The button face halves the zoom; opening the drop-down refreshes the custom text box and
        /// the named-area submenu.
        /// </summary>
        public ToolStripSplitButton ZoomButton
        {
            get { return m_ZoomButton; }
            set
            {
                if (m_ZoomButton != null)
                {
                    m_ZoomButton.ButtonClick -= new EventHandler(this.toolZoomMenu_ButtonClick);
                    m_ZoomButton.DropDownOpening -= new EventHandler(this.toolZoomMenu_DropDownOpening);
                }
                m_ZoomButton = value;
                if (m_ZoomButton != null)
                {
                    m_ZoomButton.ButtonClick += new EventHandler(this.toolZoomMenu_ButtonClick);
                    m_ZoomButton.DropDownOpening += new EventHandler(this.toolZoomMenu_DropDownOpening);
                }
            }
        }

        private ToolStripDropDownButton m_ZoomGoToButton;

        /// <summary>
        /// The first three drop-down items are fixed and kept; every item after them is rebuilt
        /// from the named areas each time the drop-down opens.
        /// </summary>
        public ToolStripDropDownButton ZoomGoToButton
        {
            get { return m_ZoomGoToButton; }
            set
            {
                if (m_ZoomGoToButton != null)
                {
                    m_ZoomGoToButton.DropDownOpening -= new EventHandler(this.toolZoomNamed_DropDownOpening);
                }
                m_ZoomGoToButton = value;
                if (m_ZoomGoToButton != null)
                {
                    m_ZoomGoToButton.DropDownOpening += new EventHandler(this.toolZoomNamed_DropDownOpening);
                }
            }
        }
        /// <summary>
        /// Set by FillComboBox; while it is null, OnZoomChanged and ZoomTarget skip updating its
        /// text.
        /// </summary>
        protected ToolStripComboBox m_combobox;
        /// <summary>
        /// These bounds apply only to typed percentages; the preset and relative commands set the
        /// zoom without this clamp, so Zoom1 gives 0.01.
        /// </summary>
        protected float m_minvalue = 0.1f;
        protected float m_maxvalue = 4.0f;

        /// <summary>
        /// Both loops register one command per table entry, each bound through its own ZoomHandler
        /// to a fixed value: Zoom50 sets the zoom to 0.5, and ZoomIn2 multiplies it by 2. The save
        /// and organize commands are plain EventHandlers on this agent.
        /// </summary>
        public ZoomAgent()
        {
            m_setting = false;
            ZoomHandler<float>.ZoomDelegate onaccept = new ZoomHandler<float>.ZoomDelegate(ZoomTo);
            foreach (KeyValuePair<string, float> item in m_ZoomToCommands)
            {
                CommandAgent.Main.SetCommand(item.Key, new ZoomHandler<float>(onaccept, item.Value).Handler());
            }
            ZoomHandler<float>.ZoomDelegate onzoomin = new ZoomHandler<float>.ZoomDelegate(ZoomIn);
            foreach (KeyValuePair<string, float> item in m_ZoomInCommands)
            {
                CommandAgent.Main.SetCommand(item.Key, new ZoomHandler<float>(onzoomin, item.Value).Handler());
            }

            CommandAgent.Main.SetCommand("ZoomSaveAs", new EventHandler(toolStripZoomSaveAs_Click));
            CommandAgent.Main.SetCommand("ZoomOrganize", new EventHandler(toolStripZoomOrganize_Click));
        }
        /// <summary>
        /// Mirrors the target's zoom into the combo box, so 1.5 shows as "150%". When m_setting
        /// shows the agent itself is writing a typed value, the text stays as entered, provided the
        /// target raises the event from its Zoom setter.
        /// </summary>
        protected void OnZoomChanged(object sender, EventArgs e)
        {
            if (m_target != null && m_combobox != null && !m_setting)
                m_combobox.Text = FormatZoom(m_target.Zoom);
        }
        public IZoomable ZoomTarget
        {
            get { return m_target; }
            set
            {
                // Assigning the current target again does nothing.
                if (m_target != value)
                {
                    if (m_target != null)
                        m_target.ZoomChanged -= new EventHandler(OnZoomChanged);
                    m_target = value;
                    // Each registered zoom command is enabled only while a target is attached; the
                    // command names are the ones the constructor registered.
                    bool enabled = m_target != null;
                    foreach (KeyValuePair<string, float> item in m_ZoomToCommands)
                    {
                        CommandAgent.Main[item.Key].Enabled = enabled;
                    }
                    foreach (KeyValuePair<string, float> item in m_ZoomInCommands)
                    {
                        CommandAgent.Main[item.Key].Enabled = enabled;
                    }
                    if (enabled && m_combobox != null)
                        m_combobox.Text = FormatZoom(m_target.Zoom);
                    // The old target was unhooked first, so only the current target drives the
                    // combo box.
                    if (m_target != null)
                        m_target.ZoomChanged += new EventHandler(OnZoomChanged);
                }
            }
        }
        /// <summary>
        /// Adds one formatted entry per m_ZoomToCommands item in table order, so a selected index
        /// maps back to the same table entry, and routes the Enter key through toolZoomBox_KeyDown.
        /// Each call adds the entries and handlers again.
        /// </summary>
        public void FillComboBox(ToolStripComboBox zoom)
        {
            m_combobox = zoom;
            foreach (KeyValuePair<string, float> item in m_ZoomToCommands)
                zoom.Items.Add(FormatZoom(item.Value));

            zoom.SelectedIndexChanged += new EventHandler(OnSelectedIndexChanged);
            zoom.KeyDown += new KeyEventHandler(toolZoomBox_KeyDown);
        }

        /// <summary>
        /// SelectedIndex is -1 when the text was typed rather than picked, so only list picks reach
        /// ZoomTo; index 3 picks the fourth entry, 0.5.
        /// </summary>
        protected void OnSelectedIndexChanged(object sender, EventArgs e)
        {
            if (((ToolStripComboBox)sender).SelectedIndex >= 0)
                ZoomTo(m_ZoomToCommands[((ToolStripComboBox)sender).SelectedIndex].Value);
        }
        /// <summary>
        /// Relative step: starting from zoom 0.75, ZoomIn2 gives 1.5 and ZoomOut2 gives 0.375.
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
        /// <summary>
        /// Used by the named-area menu items; the view decides how a name maps to an area.
        /// </summary>
        private void ZoomToName(string param)
        {
            if (m_target != null)
                m_target.ZoomTo(param);
        }
        #region Dropdown Commands
        /// <summary>
        /// Only a confirmed dialog with a non-empty name saves. The name is written onto the
        /// ZoomArea object that CurrentArea returned, and that object is then passed to SaveArea.
        /// </summary>
        private void toolStripZoomSaveAs_Click(object sender, EventArgs e)
        {
            if (m_target != null)
            {
                using (ZoomSaveAs diag = new ZoomSaveAs())
                if (diag.ShowDialog() == DialogResult.OK && !String.IsNullOrEmpty(diag.NameBox.Text))
                {
                    ZoomArea target = m_target.CurrentArea;
                    target.Name = diag.NameBox.Text;
                    m_target.SaveArea(target);
                }
            }
        }
        /// <summary>
        /// The dialog edits the list of names. On OK the target's named areas are reordered and
        /// pruned to match that list; on cancel nothing changes.
        /// </summary>
        private void toolStripZoomOrganize_Click(object sender, EventArgs e)
        {
            if (m_target != null && m_target.NamedAreas != null)
            {
                using (ZoomOrganize diag = new ZoomOrganize())
                {
                    diag.things = m_target.NamedAreas.Names;
                    if (diag.ShowDialog() == DialogResult.OK)
                    {
                        m_target.NamedAreas.SortAndDelete(diag.things);
                    }
                }
            }
        }

        private void toolStripZoomHome_Click(object sender, EventArgs e)
        {
            if (m_target != null)
                m_target.ZoomTo("Home");
        }
        #endregion
        #region Zoom Controls
        /// <summary>
        /// Enter closes the split button's drop-down, which needs ZoomButton assigned, then applies
        /// the typed percentage using only its leading digits. "150%" becomes "150", which
        /// ParseZoom turns into 1.5. "1000" gives 10, clamped to 4.0. "12.5" stops at the dot and
        /// gives 0.12. "%50" leaves "", the parse fails, and the zoom is unchanged.
        /// </summary>
        private void toolZoomCustom_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                ZoomButton.HideDropDown();
                string text = ZoomCustom.Text.Trim();
                if (text.Length > 0)
                {
                    //limit input to first sequence of digits, by definition in zoom popups there will be no more than that
                    for (int i = 0; i < text.Length; i++)
                    {
                        if (!Char.IsDigit(text[i]))
                        {
                            text = text.Substring(0, i);
                            break;
                        }
                    }
                    float result;
                    if (ParseZoom(text, out result) && m_target != null)
                    {
                        // m_setting brackets the write so OnZoomChanged does not replace the text
                        // while the user's value is applied.
                        m_setting = true;
                        m_target.Zoom = Math.Min(m_maxvalue, Math.Max(m_minvalue, result));
                        m_setting = false;
                    }
                }
                // The Enter key is swallowed whether or not a zoom was applied.
                e.SuppressKeyPress = true;
                e.Handled = true;
            }
        }
        /// <summary>
        /// Same filter, parse and clamp as the custom box, reading the combo box text instead, so
        /// typing "75" or "75%" and pressing Enter sets 0.75.
        /// </summary>
        private void toolZoomBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                string text = ((ToolStripComboBox)sender).Text.Trim();
                if (text.Length > 0)
                {
                    //limit input to first sequence of digits, by definition in zoom popups there will be no more than that
                    for (int i = 0; i < text.Length; i++)
                    {
                        if (!Char.IsDigit(text[i]))
                        {
                            text = text.Substring(0, i);
                            break;
                        }
                    }
                    float result;
                    if (ParseZoom(text, out result) && m_target != null)
                    {
                        m_setting = true;
                        m_target.Zoom = Math.Min(m_maxvalue, Math.Max(m_minvalue, result));
                        m_setting = false;
                    }
                }
                e.SuppressKeyPress = true;
                e.Handled = true;
            }
        }

        /// <summary>
        /// Clicking the button face, not its arrow, halves the zoom: 1.0 becomes 0.5, with no lower
        /// bound.
        /// </summary>
        private void toolZoomMenu_ButtonClick(object sender, EventArgs e)
        {
            if (m_target != null)
                m_target.Zoom /= 2.0f;
        }

        /// <summary>
        /// Writes the current zoom into the custom box so it opens showing the live value, then
        /// rebuilds the named submenu from scratch; this expects ZoomCustom to be assigned.
        /// </summary>
        private void toolZoomMenu_DropDownOpening(object sender, EventArgs e)
        {
            if (m_target != null)
            {
                ZoomCustom.Text = FormatZoom(m_target.Zoom);
                if (ZoomNamed != null)
                {
                    ZoomNamed.DropDownItems.Clear();
                    if (m_NamedZoomHandler != null)
                        m_NamedZoomHandler.Clear();
                    else
                        m_NamedZoomHandler = new List<ZoomHandler<string>>();
                    // With no named areas, the submenu is left empty and disabled.
                    if (m_target.NamedAreas == null)
                    {
                        ZoomNamed.Enabled = false;
                        return;
                    }
                    ZoomArea[] items = m_target.NamedAreas.Areas;
                    if (items == null || items.Length == 0)
                    {
                        ZoomNamed.Enabled = false;
                        return;
                    }
                    ZoomNamed.Enabled = true;
                    ZoomHandler<string>.ZoomDelegate onzoomname = new ZoomHandler<string>.ZoomDelegate(ZoomToName);
                    // One menu item per area, labelled with its name and passing that name to
                    // ZoomToName, so renames in NamedAreas appear only on the next opening.
                    foreach (ZoomArea a in items)
                    {
                        ToolStripMenuItem item = new ToolStripMenuItem(a.Name);
                        ZoomHandler<string> handler = new ZoomHandler<string>(onzoomname, a.Name);
                        m_NamedZoomHandler.Add(handler);
                        item.Click += handler.Handler();
                        ZoomNamed.DropDownItems.Add(item);
                    }
                }
            }
        }
        /// <summary>
        /// Holds the handlers made for the current named-area items; both drop-down builders clear
        /// and refill this one list.
        /// </summary>
        private List<ZoomHandler<string>> m_NamedZoomHandler;

        /// <summary>
        /// Leaves the menu as it was when there is no target or no named areas.
        /// </summary>
        private void toolZoomNamed_DropDownOpening(object sender, EventArgs e)
        {
            if (m_target != null && m_target.NamedAreas != null)
            {
                // Items 0 to 2 are fixed entries, and everything past them came from the previous
                // opening and is removed; items 1 and 2 are shown only when at least one named
                // area exists.
                while (m_ZoomGoToButton.DropDownItems.Count > 3)
                    m_ZoomGoToButton.DropDownItems.RemoveAt(3);
                if (m_NamedZoomHandler != null)
                    m_NamedZoomHandler.Clear();
                else
                    m_NamedZoomHandler = new List<ZoomHandler<string>>();
                m_ZoomGoToButton.DropDownItems[1].Visible = m_target.NamedAreas.Areas != null && m_target.NamedAreas.Areas.Length != 0;
                m_ZoomGoToButton.DropDownItems[2].Visible = m_target.NamedAreas.Areas != null && m_target.NamedAreas.Areas.Length != 0;
                ZoomArea[] items = m_target.NamedAreas.Areas;
                if (items != null && items.Length != 0)
                {
                    ZoomHandler<string>.ZoomDelegate onzoomname = new ZoomHandler<string>.ZoomDelegate(ZoomToName);
                    foreach (ZoomArea a in items)
                    {
                        ToolStripMenuItem item = new ToolStripMenuItem(a.Name);
                        ZoomHandler<string> handler = new ZoomHandler<string>(onzoomname, a.Name);
                        m_NamedZoomHandler.Add(handler);
                        item.Click += handler.Handler();
                        m_ZoomGoToButton.DropDownItems.Add(item);
                    }
                }
            }
        }
        /// <summary>
        /// Reads a whole percentage in the current culture and divides it by 100, so "200" gives
        /// 2.0. Overrides must stay the inverse of FormatZoom, because typed and displayed text
        /// pass through both.
        /// </summary>
        public virtual bool ParseZoom(string text, out float zoom)
        {
            if (float.TryParse(text, out zoom))
            {
                zoom /= 100;
                return true;
            }
            else return false;
        }
        /// <summary>
        /// The "0%" format multiplies by 100 and shows a whole percent using the current culture's
        /// percent pattern, so 0.75 gives "75%".
        /// </summary>
        public virtual string FormatZoom(float zoom)
        {
            return zoom.ToString("0%");
        }

        /// <summary>
        /// Preset absolute zooms; this order is also the combo box order that
        /// OnSelectedIndexChanged indexes into.
        /// </summary>
        protected static KeyValuePair<string, float>[] m_ZoomToCommands = new KeyValuePair<string, float>[] {
            new KeyValuePair<string, float>("Zoom1", 0.01f), new KeyValuePair<string, float>("Zoom10", 0.1f),
            new KeyValuePair<string, float>("Zoom25", 0.25f), new KeyValuePair<string, float>("Zoom50", 0.5f),
            new KeyValuePair<string, float>("Zoom75", 0.75f), new KeyValuePair<string, float>("Zoom100", 1.0f),
            new KeyValuePair<string, float>("Zoom150", 1.5f), new KeyValuePair<string, float>("Zoom200", 2.0f),
            new KeyValuePair<string, float>("Zoom300", 3.0f), new KeyValuePair<string, float>("Zoom400", 4.0f) };
        /// <summary>
        /// Relative steps, applied by multiplying the current zoom.
        /// </summary>
        protected static KeyValuePair<string, float>[] m_ZoomInCommands = new KeyValuePair<string, float>[] {
            new KeyValuePair<string, float>("ZoomIn2", 2.0f), new KeyValuePair<string, float>("ZoomOut2", 0.5f) };
        /// <summary>
        /// Needed to have a bound strong reference for anonymous method
        /// Making strong reference from this to outside belongs to life policy
        /// </summary>
        public class ZoomHandler<T>
        {
            public delegate void ZoomDelegate(T param);
            protected ZoomDelegate m_function;
            protected T m_param;
            public ZoomHandler(ZoomDelegate function, T param)
            {
                m_function = function;
                m_param = param;
            }
            /// <summary>
            /// Each call returns a new delegate bound to this instance, so an item's Click
            /// subscription keeps this handler and its parameter reachable.
            /// </summary>
            public EventHandler Handler()
            {
                return new EventHandler(this.Click);
            }
            /// <summary>
            /// Runs the bound function with the stored parameter; any exception goes to the
            /// application's error handler instead of propagating out of the click event.
            /// </summary>
            public void Click(object sender, EventArgs e)
            {
                try
                {
                    m_function(m_param);
                }
                catch (Exception ex)
                {
                    Central.Instance.Get<IErrorHandler>((Key<Central, IErrorHandler>)Sole.ErrorHandler).ReportError(ex);
                }
            }
        }
        #endregion
    }
}
