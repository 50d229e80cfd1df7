/*
 * Edits a copy of the configuration file list: SetData fills the list box with the file names of
 * the caller's list, and Add, Remove, Up and Down change only the list box. OK calls Apply, which
 * replaces the caller's list with new ConfigItems built from the shown names in their shown order.
 * Cancel leaves the caller's list untouched. SetData must be called before OK, because Apply
 * writes into the list it received.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using StratNav.Frame.Config;

namespace StratNav.Forms
{
    /// <summary>
    /// Edits the user's configuration files (ChangeConfigStack): the files are loaded in list order,
    /// later ones over earlier ones. The licence configuration is shown but not editable. The list
    /// given to SetData is changed only when the dialog ends with OK.
    /// </summary>
    public class FormConfigStack : Form
    {
        /// <summary>
        /// The caller's list, kept by reference and rewritten only by Apply.
        /// </summary>
        private BindingList<ConfigItem> m_files;
        private readonly ListBox m_list = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };
        private readonly Label m_license = new Label { Dock = DockStyle.Top, AutoEllipsis = true, Height = 20 };

        public FormConfigStack()
        {
            var t = Central.Instance.Translator();
            Text = t["ConfigStack"];
            Width = 520; Height = 320;
            StartPosition = FormStartPosition.CenterParent;
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Right, FlowDirection = FlowDirection.TopDown, Width = 110 };
            // Adds each translated button to the panel in call order and returns it, so OK and
            // Cancel can become AcceptButton and CancelButton.
            Button Add(string text, EventHandler click)
            {
                var b = new Button { Text = t[text], Width = 100 };
                b.Click += click;
                buttons.Controls.Add(b);
                return b;
            }
            Add("Add", (s, e) => AddFile());
            // Does nothing when no entry is selected.
            Add("Remove", (s, e) => { if (m_list.SelectedIndex >= 0) m_list.Items.RemoveAt(m_list.SelectedIndex); });
            Add("Up", (s, e) => Move(-1));
            Add("Down", (s, e) => Move(1));
            // Apply runs before DialogResult is set, because setting it closes the modal dialog.
            AcceptButton = Add("OK", (s, e) => { Apply(); DialogResult = DialogResult.OK; });
            CancelButton = Add("Cancel", (s, e) => DialogResult = DialogResult.Cancel);
            // The Fill list is added first so it is docked last and takes only the space the top
            // label and the right button panel leave.
            Controls.Add(m_list);
            Controls.Add(buttons);
            Controls.Add(m_license);
        }

        public void SetData(BindingList<ConfigItem> files, string licenseFile)
        {
            m_files = files;
            m_list.Items.Clear();
            foreach (var f in files) m_list.Items.Add(f.FileName);
            // A null licence file shows as an empty label.
            m_license.Text = licenseFile ?? string.Empty;
        }

        private void AddFile()
        {
            using (var o = new OpenFileDialog { Filter = "*.dat|*.dat|*.xml|*.xml", CheckFileExists = true })
                if (o.ShowDialog(this) == DialogResult.OK)
                    m_list.Items.Add(o.FileName);
        }

        private void Move(int by)
        {
            var i = m_list.SelectedIndex;
            // Stops at either end: with 3 items, item 2 moved by +1 gives 3, which is not below
            // Count, so nothing moves.
            if (i < 0 || i + by < 0 || i + by >= m_list.Items.Count) return;
            var item = m_list.Items[i];
            m_list.Items.RemoveAt(i);
            m_list.Items.Insert(i + by, item);
            // Keeps the moved item selected so that repeated presses keep moving it.
            m_list.SelectedIndex = i + by;
        }

        private void Apply()
        {
            m_files.Clear();
            foreach (var f in m_list.Items.Cast<string>()) m_files.Add(new ConfigItem(f));
        }
    }
}
