using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Evdavik.Attachments
{
    /// <summary>
    /// One attached file as collected from a document: the attachment lists (owners) that hold it.
    /// </summary>
    public class AttachmentLink
    {
        public string link;
        public readonly List<AttList> Owners = new List<AttList>();

        public AttachmentLink(string link) { this.link = link; }

        /// <summary>Removes the file from every list that holds it.</summary>
        public void Delete()
        {
            foreach (var owner in Owners)
                owner.RemoveAll(x => string.Equals(x, link, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Points every list that holds the file at newLink instead; link keeps the file as collected.</summary>
        public void Rename(string newLink)
        {
            foreach (var owner in Owners)
                for (int i = 0; i < owner.Count; i++)
                    if (string.Equals(owner[i], link, StringComparison.OrdinalIgnoreCase))
                        owner[i] = newLink;
        }
    }

    /// <summary>
    /// The attachments of a whole document, one entry per file (compared ignoring case); the parts of
    /// the document add their attachment lists (GetAllAttachments).
    /// </summary>
    public class LinkCollection
    {
        public readonly Dictionary<string, AttachmentLink> list = new Dictionary<string, AttachmentLink>(StringComparer.OrdinalIgnoreCase);

        public void Add(AttList owner)
        {
            if (owner == null) return;
            foreach (var l in owner.Where(x => !string.IsNullOrEmpty(x)))
            {
                if (!list.TryGetValue(l, out var al)) list.Add(l, al = new AttachmentLink(l));
                if (!al.Owners.Contains(owner)) al.Owners.Add(owner);
            }
        }
    }

    /// <summary>A row of the attachment overview: the file as edited, and the link it came from.</summary>
    public class AttLinks
    {
        public readonly AttachmentLink link;
        public string File { get; set; }

        public AttLinks(string key, AttachmentLink link) { File = key; this.link = link; }

        /// <summary>Writes an edited file name back into the lists that hold the file.</summary>
        public void Update()
        {
            if (!string.IsNullOrEmpty(File) && !string.Equals(File, link.link, StringComparison.OrdinalIgnoreCase))
                link.Rename(File);
        }
    }

    /// <summary>The rows of an attachment dialog.</summary>
    public class AttachmentListe : List<object> { }

    /// <summary>
    /// Overview of all attachments of the document (RIKOCommands "Attachments"): the files can be
    /// renamed, opened or removed.
    /// </summary>
    public class AllAttachmentForm : Form
    {
        public AttachmentListe links = new AttachmentListe();
        public readonly DataGridView HeadedTable1 = new DataGridView
        {
            Dock = DockStyle.Fill, AllowUserToAddRows = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        };
        public readonly ToolStrip toolbar = new ToolStrip();

        public AllAttachmentForm()
        {
            Text = Evdavik.Services._CentralServices.Translator(Central.Instance)["Attachments"];
            Width = 640; Height = 420;
            StartPosition = FormStartPosition.CenterParent;
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
            var cancel = new Button { Text = "Abbrechen", DialogResult = DialogResult.Cancel };
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            buttons.Controls.Add(cancel); buttons.Controls.Add(ok);
            AcceptButton = ok; CancelButton = cancel;
            Controls.Add(HeadedTable1);
            Controls.Add(toolbar);
            Controls.Add(buttons);
        }
    }

    /// <summary>
    /// Shows the rows (AttLinks) in the table; the toolbar opens or removes the selected file.
    /// GetData takes the table back into the rows: edited names, removed rows.
    /// </summary>
    public class AllAttachmentRowsetFormatter
    {
        private readonly AttachmentListe m_links;
        private readonly DataGridView m_table;

        public AllAttachmentRowsetFormatter(AttachmentListe links, DataGridView table, ToolStrip toolbar)
        {
            m_links = links;
            m_table = table;
            table.Columns.Add("File", "Datei");
            foreach (AttLinks l in links)
                table.Rows[table.Rows.Add(l.File)].Tag = l;
            toolbar.Items.Add("Öffnen", null, (s, e) =>
            {
                if (m_table.CurrentRow?.Cells[0].Value is string f && !string.IsNullOrEmpty(f))
                    Evdavik.BaseCtrl.DocumentLinkItemHandler.OpenDocument(f);
            });
            toolbar.Items.Add("Entfernen", null, (s, e) => { if (m_table.CurrentRow != null) m_table.Rows.Remove(m_table.CurrentRow); });
        }

        public void GetData()
        {
            m_links.Clear();
            foreach (DataGridViewRow row in m_table.Rows)
            {
                var l = (AttLinks)row.Tag;
                l.File = row.Cells[0].Value as string;
                m_links.Add(l);
            }
        }
    }
}
