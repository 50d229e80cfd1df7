using System;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;

namespace Evdavik.Attachments
{
    /// <summary>
    /// List of attached files or links of a text value (one per line, bound through
    /// Attachments); double-clicking an entry opens it.
    /// </summary>
    public class AttachmentControl : UserControl
    {
        private readonly ListBox m_list = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };

        public event EventHandler AttachmentsChanged;

        public AttachmentControl()
        {
            Controls.Add(m_list);
            m_list.DoubleClick += (s, e) => { if (m_list.SelectedItem != null) Process.Start(m_list.SelectedItem.ToString()); };
            var add = new Button { Text = "+", Dock = DockStyle.Right, Width = 24 };
            add.Click += OnAdd;
            Controls.Add(add);
        }

        public string Attachments
        {
            get => string.Join(Environment.NewLine, m_list.Items.Cast<object>());
            set
            {
                m_list.Items.Clear();
                m_list.Items.AddRange((value ?? string.Empty).Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries));
            }
        }

        public delegate void DialogClosedEventHandler();
        /// <summary>Raised after the user added an attachment.</summary>
        public event DialogClosedEventHandler DialogClosed;

        /// <summary>The attachments as a list, one entry per file or link.</summary>
        public AttList AttList
        {
            get { var l = new AttList(); l.AddRange(m_list.Items.Cast<object>().Select(o => o.ToString())); return l; }
            set { m_list.Items.Clear(); if (value != null) m_list.Items.AddRange(value.Cast<object>().ToArray()); }
        }

        private void OnAdd(object sender, EventArgs e)
        {
            using (var d = new OpenFileDialog())
                if (d.ShowDialog(this) == DialogResult.OK)
                {
                    m_list.Items.Add(d.FileName);
                    AttachmentsChanged?.Invoke(this, EventArgs.Empty);
                    DialogClosed?.Invoke();
                }
        }
    }

    /// <summary>Attached files or links of a data object (ids or paths).</summary>
    [Serializable]
    public class AttList : System.Collections.Generic.List<string>
    {
        public string[] items => ToArray();
    }
}

namespace Evdavik.Attachments
{
    /// <summary>Table cell editor of an attachment (file path): the cell's button picks the file (037 FormRisikoInventar).</summary>
    public class AttachmentEditor : Evdavik.Elements.Table.TextWithButtonEditor
    {
        public override void ShowDialog(Evdavik.Elements.Table.CellArgs a, int button)
        {
            using (var d = new OpenFileDialog())
            {
                if (a.cell.Value is string path && path.Length > 0) d.FileName = path;
                if (d.ShowDialog() == DialogResult.OK) a.cell.Value = d.FileName;
            }
        }
    }
}

namespace Evdavik.Elements.Table
{
    /// <summary>Grid column of attachments: the file path of each row as text (037 Schadenhistorie).</summary>
    public class AttachmentColumn : DataGridViewTextBoxColumn
    {
    }
}
