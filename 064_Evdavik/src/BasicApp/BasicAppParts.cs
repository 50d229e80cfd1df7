// C# copies of the members the C# BasicApp/NavBase code uses from classes of the VB part
// 005_EvdavikBasicApp (RecentFileList, GenericFileType, ToolbarOptions, HelpManager, NavBase.forms.Heading),
// plus TreeBuilder.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik.BaseCtrl;
using Evdavik.Commands;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;

namespace Evdavik.BasicApp
{
    /// <summary>Most recently used files, newest first.</summary>
    public class RecentFileList
    {
        /// <summary>
        /// Holds the newest file at index 0. AddFile and the maxfiles setter trim the list, but the
        /// MRU setter does not.
        /// </summary>
        private readonly List<string> m_files = new List<string>();
        private int m_maxMRU = 4;
        public static readonly SettingsKey<RecentFileList> DefaultSettingsName = "MRU";

        /// <summary>
        /// The getter returns a new array, so callers cannot change the list through it. The setter
        /// replaces the whole list and drops null and empty entries, but it neither removes
        /// duplicates nor trims to maxfiles.
        /// </summary>
        public string[] MRU
        {
            get => m_files.ToArray();
            set
            {
                m_files.Clear();
                m_files.AddRange(value.Where(s => !string.IsNullOrEmpty(s)));
            }
        }

        /// <summary>Values above 10 are ignored.</summary>
        public int maxfiles
        {
            get => m_maxMRU;
            // Setting the current value does nothing. A smaller value cuts the oldest entries from
            // the end: with 6 files and maxfiles set to 4, the entries at indexes 4 and 5 are
            // removed.
            set
            {
                if (value <= 10 && value != m_maxMRU)
                {
                    m_maxMRU = value;
                    if (m_files.Count > value) m_files.RemoveRange(value, m_files.Count - value);
                }
            }
        }

        /// <summary>A file already listed moves to the top.</summary>
        public void AddFile(string file)
        {
            // Remove followed by Insert(0) moves an existing entry to the front instead of listing
            // it twice. The match is case-sensitive, because it uses string equality.
            m_files.Remove(file);
            m_files.Insert(0, file);
            // With maxfiles 4 and four files listed, adding a new file makes five, and the oldest
            // one at index 4 is dropped.
            if (m_files.Count > maxfiles) m_files.RemoveRange(maxfiles, m_files.Count - maxfiles);
        }

        /// <summary>
        /// Returns null when the list is empty.
        /// </summary>
        public string MostRecent() => m_files.Count == 0 ? null : m_files[0];
    }

    /// <summary>File type matching every extension ("All files").</summary>
    public class GenericFileType : PlainFileType
    {
        /// <summary>
        /// The display name is the translator's "AllFiles" text, and ".*" is the extension pattern.
        /// </summary>
        public GenericFileType() : base(Central.Instance.Get<ILocalizeString>(Sole.Translator)["AllFiles"], ".*", false) { }
    }

    /// <summary>Toolbar display settings (stored as "Toolbar").</summary>
    [XmlRoot("Toolbar")]
    public class ToolbarOptions
    {
        public const string DefaultSettingsName = "Toolbar";
        /// <summary>
        /// Starts at 2, so text is shown beside the icon by default.
        /// </summary>
        private int m_textalign = 2;
        public bool Visible { get; set; } = true;
        public bool UseLargeIcons { get; set; }

        /// <summary>0 = tooltips only, 1 = text under the icon, 2 = text beside it; others give 0.</summary>
        public int TextAlign
        {
            // The getter never returns a negative value.
            get => Math.Max(0, m_textalign);
            // Out-of-range input is not clamped to the nearer end: both 5 and -1 become 0.
            set => m_textalign = value > 2 || value < 0 ? 0 : value;
        }
    }

    /// <summary>Help commands and context help of tree nodes (IHelpPage or [Help] attribute).</summary>
    public class HelpManager
    {
        private string m_helpfile;
        /// <summary>
        /// Null until AddCommands runs, so helpfile changes made before that do not touch any
        /// command state.
        /// </summary>
        protected CommandAgent m_agent;

        public string helpfile
        {
            get => m_helpfile;
            set
            {
                m_helpfile = value;
                // Once commands are registered, changing the help file switches the three help
                // commands on or off.
                if (m_agent != null) EnableCommands();
            }
        }

        /// <summary>
        /// Registers the three handlers, then syncs their Enabled state with the current help file.
        /// </summary>
        public void AddCommands(CommandAgent agent)
        {
            m_agent = agent;
            agent.SetCommand("HelpIndex", CmdHelpIndex);
            agent.SetCommand("HelpSearch", CmdHelpSearch);
            agent.SetCommand("HelpContents", CmdHelpContents);
            EnableCommands();
        }

        private void EnableCommands()
        {
            // Each help command is enabled only while a help file name is set.
            foreach (var c in new[] { "HelpIndex", "HelpSearch", "HelpContents" })
                m_agent[c].Enabled = !string.IsNullOrEmpty(m_helpfile);
        }

        public void CmdHelpContents(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(m_helpfile)) Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile);
        }

        public void CmdHelpIndex(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(m_helpfile)) Help.ShowHelpIndex(NavBase.Program.MainWindow, m_helpfile);
        }

        public void CmdHelpSearch(object sender, EventArgs e)
        {
            // HelpNavigator.Find opens the search view of the help file.
            if (!string.IsNullOrEmpty(m_helpfile)) Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile, HelpNavigator.Find, "");
        }

        public void OnTreeViewHelpRequested(object sender, HelpEventArgs hlpevent)
        {
            // The sender may be a TreeView or a PagedFrameWindow whose TreeView1 selection is
            // used. Any other sender, or no selected node, returns without marking the event
            // handled.
            TreeNode node = (sender as TreeView)?.SelectedNode ?? (sender as PagedFrameWindow)?.TreeView1.SelectedNode;
            if (node == null) return;
            // The page is looked up in this order: the IHelpPage indexer with an empty key, then
            // the url of the first HelpAttribute declared on the node's own type (inherited
            // attributes are not searched), and finally the help file opened with the node text as
            // keyword.
            string page = (node as IHelpPage)?[string.Empty];
            if (string.IsNullOrEmpty(page))
                page = node.GetType().GetCustomAttributes(typeof(HelpAttribute), false).Cast<HelpAttribute>().FirstOrDefault()?.url;
            if (!string.IsNullOrEmpty(page)) ContextHelp(page);
            else if (!string.IsNullOrEmpty(m_helpfile)) Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile, node.Text);
            // The event is marked handled even when no help file exists and nothing is shown.
            hlpevent.Handled = true;
        }

        public void ContextHelp(string page)
        {
            // Without a help file nothing is shown, even for a page found through a HelpAttribute.
            if (string.IsNullOrEmpty(m_helpfile)) return;
            // HelpNavigator.Topic opens that page inside the help file; an empty page opens the
            // help file itself.
            if (!string.IsNullOrEmpty(page)) Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile, HelpNavigator.Topic, page);
            else Help.ShowHelp(NavBase.Program.MainWindow, m_helpfile);
        }
    }

    /// <summary>
    /// Options dialog: one tab per page; a page of an IOptionsCreator is created when its tab is
    /// first shown. OK and Apply raise ApplyClicked (with true for OK).
    /// </summary>
    public class FormOptions : Form, IFormOptions
    {
        private readonly IDocument m_doc;
        /// <summary>
        /// Static, so the last selected tab index is remembered across every options dialog in the
        /// process.
        /// </summary>
        private static int recentpage;
        protected readonly TabControl TabControl1 = new TabControl { Dock = DockStyle.Fill };
        protected readonly Button OK = new Button(), Apply = new Button(), Cancel = new Button(), Help = new Button();

        public event ApplyClickedHandler ApplyClicked;
        public event HelpClickedHandler HelpClicked;
        bool IFormOptions.DesignMode => DesignMode;

        public FormOptions(IDocument doc)
        {
            m_doc = doc;
            ClientSize = new Size(640, 480);
            var t = Central.Instance.Get<ILocalizeString>(Sole.Translator);
            Text = t["FormOptionsCaption"];
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
            foreach (var (b, key) in new[] { (Cancel, "Cancel"), (Apply, "Apply"), (OK, "OK"), (Help, "Help") })
            {
                b.Text = t[key];
                buttons.Controls.Add(b);
            }
            // OK raises ApplyClicked(true) before closing the dialog; setting DialogResult is what
            // closes a modal form.
            OK.Click += (s, e) => { ApplyClicked?.Invoke(true); recentpage = TabControl1.SelectedIndex; DialogResult = DialogResult.OK; };
            Apply.Click += (s, e) => ApplyClicked?.Invoke(false);
            // Cancel also remembers the tab but raises nothing, while Apply raises
            // ApplyClicked(false) and leaves the dialog open.
            Cancel.Click += (s, e) => { recentpage = TabControl1.SelectedIndex; DialogResult = DialogResult.Cancel; };
            Help.Click += (s, e) => HelpClicked?.Invoke(TabControl1.SelectedTab);
            Controls.Add(TabControl1);
            Controls.Add(buttons);
            // Every selection change gives TabActivation the chance to build a lazily created
            // page.
            TabControl1.SelectedIndexChanged += (s, e) => TabActivation();
        }

        public void AddPage(UserControl page)
        {
            var tp = new TabPage(page.Text);
            page.Dock = DockStyle.Fill;
            tp.Controls.Add(page);
            TabControl1.TabPages.Add(tp);
        }

        /// <summary>
        /// The creator waits in the tab's Tag, and the tab stays empty until it is first selected.
        /// </summary>
        public void AddPage(IOptionsCreator creator) => TabControl1.TabPages.Add(new TabPage(creator.Text) { Tag = creator });

        private void TabActivation()
        {
            var tp = TabControl1.SelectedTab;
            if (tp?.Tag is IOptionsCreator creator)
            {
                // The Tag is cleared before creating, so each creator builds its control only
                // once.
                tp.Tag = null;
                var c = creator.CreateControl(this, m_doc);
                c.Dock = DockStyle.Fill;
                tp.Controls.Add(c);
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // A remembered index from a dialog with more tabs is ignored, and the default tab
            // stays selected. TabActivation is called directly because no selection change may
            // occur, which would otherwise leave the first visible tab empty.
            if (recentpage < TabControl1.TabCount) TabControl1.SelectedIndex = recentpage;
            TabActivation();
        }
    }

    /// <summary>Options page of the file handling settings (FileHandlingOptions, saved on OK/Apply).</summary>
    public class FileOpenPage : UserControl
    {
        private readonly FileHandlingOptions m_options;

        public FileOpenPage(IFormOptions form, bool editable)
        {
            var settings = Central.Instance.Get<ISettings>(Sole.Settings);
            // Falls back to default options when none are stored.
            m_options = settings.Get<FileHandlingOptions>(FileHandlingOptions.DefaultSettingsName) ?? new FileHandlingOptions();
            Text = Central.Instance.Get<ILocalizeString>(Sole.Translator)["FP.Caption"];
            Controls.Add(new PropertyGrid { Dock = DockStyle.Fill, SelectedObject = m_options, Enabled = editable, ToolbarVisible = false });
            // The OK flag is ignored: both OK and Apply store m_options under the settings key.
            form.ApplyClicked += ok => settings.Set(FileHandlingOptions.DefaultSettingsName, m_options);
        }
    }

    /// <summary>Fills the navigation tree with the root nodes for a document.</summary>
    public class TreeBuilder
    {
        /// <summary>
        /// The base class yields no roots, so BuildTree just clears the tree; subclasses supply the
        /// nodes.
        /// </summary>
        protected virtual FormNode[] GetRootNode(IDocument doc) => new FormNode[0];

        public void BuildTree(TreeView tree, NodeResolver resolver, IDocument doc)
        {
            // EndUpdate runs in finally, so the tree repaints even if adding a node throws.
            tree.BeginUpdate();
            try
            {
                tree.Nodes.Clear();
                foreach (var n in GetRootNode(doc)) tree.Nodes.Add(n);
            }
            finally
            {
                tree.EndUpdate();
            }
        }
    }
}

namespace NavBase.forms
{
    /// <summary>Page heading: title and info text of the current node, and its path.</summary>
    public class Heading : UserControl
    {
        private readonly Label m_heading = new Label { Dock = DockStyle.Top, AutoSize = true, Font = new Font("Arial", 14f, FontStyle.Bold) };
        private readonly Label m_path = new Label { Dock = DockStyle.Top, AutoSize = true };
        private readonly Label m_info = new Label { Dock = DockStyle.Top, AutoSize = true };

        public Heading()
        {
            // Controls docked Top stack in reverse of their collection order, so the path appears
            // above the heading and the heading above the info text.
            Controls.AddRange(new Control[] { m_info, m_heading, m_path });
            Height = 60;
        }

        public void Updateheading(FormNode crn, IDocument doc)
        {
            // A null node clears the heading and info text and, since its parent chain is empty,
            // the path too.
            m_heading.Text = crn?.heading() ?? string.Empty;
            m_info.Text = crn?.InfoText ?? string.Empty;
            // The info label is hidden when empty so it takes no space.
            m_info.Visible = m_info.Text != string.Empty;
            var path = new List<string>();
            // Walks from the parent up to the root, inserting each name at the front, so the path
            // reads root first and leaves out the node itself: node C under B under A gives "A >
            // B".
            for (var p = crn?.Parent; p != null; p = p.Parent) path.Insert(0, p.Text);
            m_path.Text = string.Join(" > ", path);
        }
    }
}
