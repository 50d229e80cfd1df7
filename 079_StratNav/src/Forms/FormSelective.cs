using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Services;

namespace Evdavik.Aggr
{
    /// <summary>
    /// A check list with OK/Cancel, the base of the selective save and load dialogs.
    /// </summary>
    public class FormCheckSelection : Form
    {
        protected readonly CheckedListBox List = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true, IntegralHeight = false };
        protected readonly FlowLayoutPanel Buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };

        public FormCheckSelection(string title)
        {
            var t = Central.Instance.Translator();
            Text = t[title];
            Width = 420; Height = 460;
            StartPosition = FormStartPosition.CenterParent;
            var cancel = new Button { Text = t["Cancel"], DialogResult = DialogResult.Cancel };
            var ok = new Button { Text = t["OK"], DialogResult = DialogResult.OK };
            Buttons.Controls.Add(cancel);
            Buttons.Controls.Add(ok);
            AcceptButton = ok; CancelButton = cancel;
            Controls.Add(List);
            Controls.Add(Buttons);
        }

        protected IEnumerable<object> Unchecked => Enumerable.Range(0, List.Items.Count).Where(i => !List.GetItemChecked(i)).Select(i => List.Items[i]);
        protected IEnumerable<object> Checked => List.CheckedItems.Cast<object>();
    }

    /// <summary>
    /// Chooses the parts (chunks) of the current document that "save selective" writes; all are
    /// ticked at first and shown by label (their merger's, as "load selective" shows them, else
    /// their external name's text in the string table). ExcludedItems are the names of the parts left out.
    /// </summary>
    public class FormSaveSelective : FormCheckSelection
    {
        private class Entry
        {
            public XMLBasedDocument.XmlDocDataItem Chunk;
            public override string ToString() => Chunk.Specification.Merger?.Label ?? Central.Instance.Translator()[Chunk.Specification.ExternalName ?? Chunk.Name];
        }

        public FormSaveSelective() : base("FileSaveSelective")
        {
            if (Central.Instance.CurrentDocumentInformation()?.Document is XMLBasedDocument doc)
                foreach (var chunk in doc.Chunks)
                    List.Items.Add(new Entry { Chunk = chunk }, true);
        }

        public IEnumerable<string> ExcludedItems => Unchecked.Cast<Entry>().Select(e => e.Chunk.Name).ToList();
    }

    /// <summary>
    /// Chooses the parts of another document that "load selective" merges into the current one
    /// (the mergers of the document template's members) and how: replace or add.
    /// </summary>
    public class FormLoadSelective : FormCheckSelection
    {
        private readonly CheckBox m_add;

        private class Entry
        {
            public IDocumentMerge Merger;
            public override string ToString() => Merger.Label ?? Merger.MergeID;
        }

        public FormLoadSelective() : base("FileLoadSelective")
        {
            m_add = new CheckBox { Text = Central.Instance.Translator()["MergeAddInto"], AutoSize = true };
            Buttons.Controls.Add(m_add);
            var template = Gouvernour.Template;
            if (template != null)
                foreach (var merger in template.Specifications.Select(s => s.Merger).Where(m => m != null).Distinct())
                    List.Items.Add(new Entry { Merger = merger }, false);
        }

        public MergeOptions Options => m_add.Checked ? MergeOptions.AddInto : MergeOptions.Replace;

        public IEnumerable<IDocumentMerge> MergeItems => Checked.Cast<Entry>().Select(e => e.Merger).ToList();
    }
}
