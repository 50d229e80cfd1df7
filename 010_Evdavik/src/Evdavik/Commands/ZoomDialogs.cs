/*
 * Two small dialogs for named zoom areas. ZoomSaveAs collects a name in the public NameBox, which
 * the caller reads after OK. ZoomOrganize is filled through things; its arrow buttons move the
 * selected name one place, X removes it, and after OK the caller reads things for the kept names
 * in their new order.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace Evdavik.Commands
{
    /// <summary>Asks for the name under which the current zoom area is saved (NameBox).</summary>
    public class ZoomSaveAs : Form
    {
        public readonly TextBox NameBox = new TextBox { Dock = DockStyle.Top };

        public ZoomSaveAs()
        {
            Text = "Zoom";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ClientSize = new System.Drawing.Size(260, 60);
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(NameBox);
            Controls.Add(ok);
            // Pressing Enter confirms the dialog with OK.
            AcceptButton = ok;
        }
    }

    /// <summary>Reorders and deletes named zoom areas; things holds the names kept, in order.</summary>
    public class ZoomOrganize : Form
    {
        private readonly ListBox m_list = new ListBox { Dock = DockStyle.Fill };

        public ZoomOrganize()
        {
            Text = "Zoom";
            ClientSize = new System.Drawing.Size(260, 200);
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Right, Width = 80, FlowDirection = FlowDirection.TopDown };
            buttons.Controls.Add(Button("▲", (s, e) => Move(-1)));
            buttons.Controls.Add(Button("▼", (s, e) => Move(1)));
            buttons.Controls.Add(Button("X", (s, e) => { if (m_list.SelectedIndex >= 0) m_list.Items.RemoveAt(m_list.SelectedIndex); }));
            // OK gets no click handler; its DialogResult closes a modal dialog.
            var ok = Button("OK", null);
            ok.DialogResult = DialogResult.OK;
            buttons.Controls.Add(ok);
            Controls.Add(m_list);
            Controls.Add(buttons);
        }

        public string[] things
        {
            // Cast<string> relies on every item being a string, which holds because items only
            // come in through this setter.
            get => m_list.Items.Cast<string>().ToArray();
            set
            {
                m_list.Items.Clear();
                m_list.Items.AddRange(value);
            }
        }

        private static Button Button(string text, EventHandler click)
        {
            var b = new Button { Text = text, Width = 70 };
            if (click != null) b.Click += click;
            return b;
        }

        private void Move(int step)
        {
            int i = m_list.SelectedIndex, j = i + step;
            // Does nothing when no item is selected (i = -1) or the move would pass an end. For
            // example, with three items and the last one selected, step +1 gives j = 3 and
            // returns.
            if (i < 0 || j < 0 || j >= m_list.Items.Count) return;
            var item = m_list.Items[i];
            m_list.Items.RemoveAt(i);
            m_list.Items.Insert(j, item);
            // Reselecting the moved item lets repeated clicks keep moving it.
            m_list.SelectedIndex = j;
        }
    }
}
