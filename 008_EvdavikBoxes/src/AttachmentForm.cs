using System.Windows.Forms;
using Evdavik.Elements.Table;

namespace Evdavik.Attachments
{
    /// <summary>One link of an attachment dialog row (076 AnpassungLine wraps each stored link).</summary>
    public class EncString
    {
        public string Text { get; set; }
        public EncString() { }
        public EncString(string text) { Text = text; }
        public override string ToString() => Text;
    }

    /// <summary>Dialog editing the links of one attachment list: a table (one link a row) with its toolbar, OK/Cancel.</summary>
    public class AttachmentForm : Form
    {
        public AttachmentListe links = new AttachmentListe();
        public readonly HeadedTable HeadedTable1 = new HeadedTable { Dock = DockStyle.Fill };
        public readonly TableTools toolbar = new TableTools { Dock = DockStyle.Top };

        public AttachmentForm()
        {
            Text = Evdavik.Services._CentralServices.Translator(Central.Instance)["Attachments"];
            Width = 520; Height = 320;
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

    /// <summary>Shows the links (EncString rows) of an AttachmentForm in its table; the toolbar adds, removes and moves rows.</summary>
    public class AttachmentRowsetFormatter : RowSet.RowsetFormatter<object>
    {
        class Rows : RowSet.RowSetList<object>
        {
            public Rows(AttachmentListe links) { list = links; }
            protected override object CreateObject() => new EncString(string.Empty);
        }

        public AttachmentRowsetFormatter(AttachmentListe links, HeadedTable ht, TableTools tb) : base(new Rows(links), ht, tb)
        {
            MatrixSetup(new[] { new RowSet.ColumnDescription { RowType = typeof(EncString), MemberName = nameof(EncString.Text), heading = "Link", width = 400 } }, links.Count);
        }
    }
}
