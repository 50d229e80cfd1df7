/*
 * Builds the main window: a navigation tree with a search box on one side, a details control
 * supplied by the caller on the other, and menus and toolbars around them. Tree selections, search
 * box matches and refresh requests all go through one shared NavigationGovernor. Navigator,
 * Favourites and Commands are each set once from outside, and Navigator must be set before
 * Favourites because the favourites agent is wired to the governor current at that moment. A
 * NodeResolver supplies the names for the search box's autocomplete list and lookup table. The
 * m_inNavigation flag stops selections the form makes itself from being sent back into the
 * governor.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Basics;
using Evdavik.Commands;
using Evdavik.Commands.FavHistNav;
using HistNav;
namespace Evdavik.BasicApp
{
	public partial class PagedFrameWindow 
		: System.Windows.Forms.Form, ICultureChanged
	{
		public PagedFrameWindow()
			: base()
		{

			//' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
			InitializeComponent();
			// The agent is handed the zoom split button and the custom zoom text box from the
			// toolbar.
			ZoomAgent zoomagent = new ZoomAgent();
			zoomagent.ZoomButton = this.toolZoomMenu;
			zoomagent.ZoomCustom = this.toolZoomCustom;


			//' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu

			TranslateMenu();
			ResourceCulture.Handle(this);
			// The public MainMenuStrip field hides Form.MainMenuStrip, so the designer's strip is
			// copied into the Form property here to make it the form's main menu.
			base.MainMenuStrip = MainMenuStrip;
			m_tb = new TextBox()
			{
				Dock = DockStyle.Top,
				AutoCompleteMode = AutoCompleteMode.SuggestAppend,
				AutoCompleteSource = AutoCompleteSource.CustomSource
			};
			// Starts empty; NodeResolverUpdate fills it once a resolver is assigned.
			m_tb.AutoCompleteCustomSource = new AutoCompleteStringCollection();
			SplitContainer1.Panel1.Controls.Add(m_tb);
			// The tree goes to the front so it docks last and fills what the search box leaves, as in SetDetails.
			SplitContainer1.Panel1.Controls.SetChildIndex(TreeView1, 0);

			m_tb.TextChanged += M_tb_TextChanged1;
		}
		NavigationGovernor m_Navigator;
		FavoriteFolder m_Favorites;
		FavNavAgent fn;
		TextBox m_tb;
		/// <summary>
		/// Keys are node full names compared with OrdinalIgnoreCase, so "Abc" and "ABC" are one
		/// entry.
		/// </summary>
		Dictionary<string, INavigateTarget> m_autocompleteitems;
		INodeResolver m_nr;

		private void Instance_CurrentFormatChanged()
		{
			RefreshNode();
		}

		/// <summary>
		/// Re-navigates to the selected node. The selection is cleared first so that setting it
		/// back to the same node is a real change. NavigateTo is called with a null requester, so
		/// M_Navigator_AfterNavigation treats it as a foreign request and reselects the node.
		/// </summary>
		void RefreshNode()
		{
			INavigateTarget nt = TreeView1.SelectedNode as INavigateTarget;
			if (nt != null)
			{
				TreeView1.SelectedNode = null;
				Navigator.NavigateTo(null, nt);
			}
		}

		/// <summary>
		/// Navigates only when the whole text equals a full name, ignoring case; a prefix such as
		/// "Ab" for "Abcd" does nothing. The lookup needs m_autocompleteitems, which only
		/// NodeResolverUpdate creates.
		/// </summary>
		private void M_tb_TextChanged1(object sender, EventArgs e)
		{
			INavigateTarget itarget;
			if (m_tb.Text != null)
			{
				if (m_autocompleteitems.TryGetValue(m_tb.Text, out itarget))
				{
					if (itarget.IsValid())
						Navigator.NavigateTo(null, itarget);
				}
			}

		}

		public INodeResolver NodeResolver
		{
			get { return m_nr; }
			set
			{
				m_nr = value;
				NodeResolverUpdate();
			}
		}

		/// <summary>
		/// A null resolver returns early and keeps the previous list. Otherwise the table and the
		/// autocomplete source are rebuilt from EnumerateNodes. If two nodes share a full name in
		/// any letter case, the later one wins.
		/// </summary>
		public void NodeResolverUpdate()
		{
			if (m_nr == null)
				return;
				m_autocompleteitems = new Dictionary<string, INavigateTarget>(StringComparer.OrdinalIgnoreCase);
			foreach (var itarget in m_nr.EnumerateNodes())
			{
				m_autocompleteitems[itarget.FullName] = itarget;
			}
			m_tb.AutoCompleteCustomSource.Clear();
			m_tb.AutoCompleteCustomSource.AddRange(m_autocompleteitems.Keys.ToArray());

		}
		/// <summary>
		/// Puts the navigation panel on the right when NavigationRight is true, otherwise on the
		/// left. The tree is added before the search box so the box docks at the top first and the
		/// tree fills the rest.
		/// </summary>
		public void SetDetails(bool NavigationRight, Control Details)
		{
			SplitContainer1.Panel1.Controls.Clear();
			SplitContainer1.Panel2.Controls.Clear();
			if (NavigationRight)
			{
				SplitContainer1.Panel1.Controls.Add(Details);
				SplitContainer1.Panel2.Controls.Add(TreeView1);
				SplitContainer1.Panel2.Controls.Add(m_tb);

				// The fixed panel keeps the navigation width when the window is resized.
				SplitContainer1.FixedPanel = FixedPanel.Panel2;
				// Leaves Panel2 exactly as wide as the tree: with a width of 438, a tree of 220
				// and a 4-pixel splitter, the distance is 214.
				SplitContainer1.SplitterDistance = SplitContainer1.Width - TreeView1.Width - SplitContainer1.SplitterWidth;
			}
			else
			{
				SplitContainer1.Panel2.Controls.Add(Details);
				SplitContainer1.Panel1.Controls.Add(TreeView1);
				SplitContainer1.Panel1.Controls.Add(m_tb);
				SplitContainer1.FixedPanel = FixedPanel.Panel1;
				SplitContainer1.SplitterDistance = TreeView1.Width;
			}
			Details.Dock = DockStyle.Fill;
		}
		bool m_inNavigation;
		/// <summary>
		/// Runs only for user selections. Selections made in M_Navigator_AfterNavigation set
		/// m_inNavigation and are skipped. A null result from BeforeNavigateTo vetoes the change,
		/// so the old node stays selected. The finally block clears the flag even if the navigation
		/// throws.
		/// </summary>
		private void TreeView1_BeforeSelect(object sender,
				System.Windows.Forms.TreeViewCancelEventArgs e)
		{
			if (!m_inNavigation)
			{
				var nt = e.Node as INavigateTarget;
				if (nt != null)
				{
					try
					{
						m_inNavigation = true;
						NavigationEventArgs args = Navigator.BeforeNavigateTo(this, nt);
						if (args == null)
						{
							e.Cancel = true;
							return;
						}
						Navigator.DoNavigateTo(args);
					}
					finally
					{
						m_inNavigation = false;
					}

				}
			}
		}
		/// <summary>
		/// Mirrors navigations started elsewhere, such as history buttons, favourites or the search
		/// box, in the tree. Requests made by this form are skipped because the tree already shows
		/// them. A target that is not a TreeNode clears the selection.
		/// </summary>
		private void M_Navigator_AfterNavigation(NavigationEventArgs args)
		{
			if (args.RequestedBy != this)
			{
				try
				{
					m_inNavigation = true;
					TreeView1.SelectedNode = args.NewTarget as TreeNode;
				}
				finally
				{
					m_inNavigation = false;
				}
			}
		}

		public Evdavik.Commands.FavHistNav.NavigationGovernor Navigator
		{
			get { return m_Navigator; }
			// A second assignment throws, and the AfterNavigation handler is attached exactly
			// once.
			set
			{
				if (m_Navigator != null)
					throw new InvalidOperationException("Can set Navigator only once");

				m_Navigator = value;
				m_Navigator.AfterNavigation += M_Navigator_AfterNavigation;
			}
		}

		public FavoriteFolder Favourites
		{
			get { return m_Favorites; }
			// Must follow Navigator, because m_Navigator is passed to the favourites agent as it
			// stands at this point.
			set
			{
				if (m_Favorites != null)
					throw new InvalidOperationException("Can set Navigator only once");
				m_Favorites = value;
				fn = new FavNavAgent();
				fn.Initialize(BackwardTool, ForwardTool, FavouritesTool, TreeView1, m_Navigator);
				fn.SetFavourites(value);
			}
		}

		CommandAgent m_Commands;
		public virtual CommandAgent Commands
		{
			get { return m_Commands; }
			// Binds each named command to its menu entry and toolbar button. Assigning null leaves
			// the property unset, so a later assignment is still accepted.
			set
			{
				if (m_Commands != null)
					throw new InvalidOperationException("cannot Set Commands more than once");
				m_Commands = value;
				if (m_Commands != null)
				{
					m_Commands["FileNew"].AddItem(FileNewMenu);
					m_Commands["FileNew"].AddItem(FileNewTool);
					m_Commands["FileOpen"].AddItem(FileOpenMenu);
					m_Commands["FileOpen"].AddItem(FileOpenTool);
					m_Commands["FileSave"].AddItem(FileSaveMenu);
					m_Commands["FileSave"].AddItem(FileSaveTool);
					m_Commands["FileSaveAs"].AddItem(FileSaveAsMenu);
					m_Commands["FilePrint"].AddItem(PrintMenu);
					m_Commands["FilePrint"].AddItem(PrintTool);
					m_Commands["FilePrintPreview"].AddItem(PrintPreviewMenu);
					m_Commands["FilePrintPreview"].AddItem(PrintPreviewTool);
					m_Commands["FilePageSetup"].AddItem(PageSetupMenu);
					m_Commands["FileExit"].AddItem(ExitMenu);
					m_Commands["Refresh"].AddItem(RefreshTool);


					m_Commands["Backward"].AddItem(BackwardTool);
					m_Commands["Forward"].AddItem(ForwardTool);
					m_Commands["HelpAbout"].AddItem(AboutMenu);

					m_Commands["HelpContents"].AddItem(HelpContents);
					m_Commands["HelpIndex"].AddItem(HelpIndex);
					m_Commands["HelpSearch"].AddItem(HelpSearch);
					m_Commands["EditCopy"].AddItem(EditCopy);
					m_Commands["EditOptions"].AddItem(EditOptions);
					m_Commands["ExcelExport"].AddItem(ExportExcelTool);
					m_Commands["WordExport"].AddItem(ExportWordTool);




				}
			}
		}

		/// <summary>
		/// Re-runs the menu translation the constructor performs.
		/// </summary>
		void ICultureChanged.OnCultureChanged()
		{
			TranslateMenu();
		}
		/// <summary>
		/// Empty hook for derived windows.
		/// </summary>
		public virtual void SaveSettings()
		{
		}
		#region Replace Menu
		/// <summary>
		/// Delete menu and add a new one
		/// </summary>
		/// <param name="menu"></param>
		/// <param name="agent">Use same agent as for this command</param>
		public void ReplaceMenu(Evdavik.Commands.Menu menu, CommandAgent agent)
		{

			var tstrip2 = MainMenuStrip;
			ToolStripItemCollection strip = tstrip2.Items;

			// Removes every top-level item, including the designer's File, Edit and Help menus. A
			// menu with null childs leaves the strip empty.
			strip.Clear();
			if (menu.childs != null)
			{
				foreach (Evdavik.Commands.Menu m in menu.childs)
					strip.Add(m.CreateMenuItem(agent));
			}

			m_Replaced = true;
		}
		bool m_Replaced;

		#endregion


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if ((components != null))
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PagedFrameWindow));
			this.StatusStrip1 = new System.Windows.Forms.StatusStrip();
			this.ToolStripContainer1 = new System.Windows.Forms.ToolStripContainer();
			this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
			this.TreeView1 = new DDT.DragDropTreeView();
			this.MainMenuStrip = new System.Windows.Forms.MenuStrip();
			this.FileMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.FileNewMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.FileOpenMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.FileSaveMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.FileSaveAsMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.Sep1 = new System.Windows.Forms.ToolStripSeparator();
			this.PageSetupMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.PrintPreviewMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.PrintMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.Sep2 = new System.Windows.Forms.ToolStripSeparator();
			this.ExitMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.EditMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.EditCopy = new System.Windows.Forms.ToolStripMenuItem();
			this.EditSep = new System.Windows.Forms.ToolStripSeparator();
			this.EditOptions = new System.Windows.Forms.ToolStripMenuItem();
			this.HelpMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.HelpContents = new System.Windows.Forms.ToolStripMenuItem();
			this.HelpIndex = new System.Windows.Forms.ToolStripMenuItem();
			this.HelpSearch = new System.Windows.Forms.ToolStripMenuItem();
			this.HelpSep = new System.Windows.Forms.ToolStripSeparator();
			this.AboutMenu = new System.Windows.Forms.ToolStripMenuItem();
			this.MainToolStrip = new System.Windows.Forms.ToolStrip();
			this.FileNewTool = new System.Windows.Forms.ToolStripButton();
			this.FileOpenTool = new System.Windows.Forms.ToolStripButton();
			this.FileSaveTool = new System.Windows.Forms.ToolStripButton();
			this.PrintTool = new System.Windows.Forms.ToolStripButton();
			this.PrintPreviewTool = new System.Windows.Forms.ToolStripButton();
			this.ToolSep1 = new System.Windows.Forms.ToolStripSeparator();
			this.RefreshTool = new System.Windows.Forms.ToolStripButton();
			this.BackwardTool = new System.Windows.Forms.ToolStripSplitButton();
			this.ForwardTool = new System.Windows.Forms.ToolStripSplitButton();
			this.FavouritesTool = new System.Windows.Forms.ToolStripDropDownButton();
			this.ToolSep2 = new System.Windows.Forms.ToolStripSeparator();
			this.toolZoomMenu = new System.Windows.Forms.ToolStripSplitButton();
			this.toolZoomIn2 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoomOut2 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
			this.toolZoomPagewidth = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoomWholePage = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
			this.toolZoom400 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoom300 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoom200 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoom150 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoom100 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoom75 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoom50 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoom25 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolZoomCustom = new System.Windows.Forms.ToolStripTextBox();
			this.ExportExcelTool = new System.Windows.Forms.ToolStripButton();
			this.ExportWordTool = new System.Windows.Forms.ToolStripButton();
			this.ImageList1 = new System.Windows.Forms.ImageList(this.components);
			this.ToolStripContainer1.BottomToolStripPanel.SuspendLayout();
			this.ToolStripContainer1.ContentPanel.SuspendLayout();
			this.ToolStripContainer1.TopToolStripPanel.SuspendLayout();
			this.ToolStripContainer1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).BeginInit();
			this.SplitContainer1.Panel1.SuspendLayout();
			this.SplitContainer1.SuspendLayout();
			this.MainMenuStrip.SuspendLayout();
			this.MainToolStrip.SuspendLayout();
			this.SuspendLayout();
			// 
			// StatusStrip1
			// 
			this.StatusStrip1.Dock = System.Windows.Forms.DockStyle.None;
			this.StatusStrip1.Location = new System.Drawing.Point(0, 0);
			this.StatusStrip1.Name = "StatusStrip1";
			this.StatusStrip1.Size = new System.Drawing.Size(438, 22);
			this.StatusStrip1.TabIndex = 2;
			this.StatusStrip1.Text = "StatusStrip1";
			// 
			// ToolStripContainer1.BottomToolStripPanel
			// 
			this.ToolStripContainer1.BottomToolStripPanel.Controls.Add(this.StatusStrip1);
			// 
			// ToolStripContainer1.ContentPanel
			// 
			this.ToolStripContainer1.ContentPanel.Controls.Add(this.SplitContainer1);
			this.ToolStripContainer1.ContentPanel.Size = new System.Drawing.Size(438, 193);
			this.ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ToolStripContainer1.Location = new System.Drawing.Point(0, 0);
			this.ToolStripContainer1.Name = "ToolStripContainer1";
			this.ToolStripContainer1.Size = new System.Drawing.Size(438, 264);
			this.ToolStripContainer1.TabIndex = 3;
			this.ToolStripContainer1.Text = "ToolStripContainer1";
			// 
			// ToolStripContainer1.TopToolStripPanel
			// 
			this.ToolStripContainer1.TopToolStripPanel.Controls.Add(this.MainMenuStrip);
			this.ToolStripContainer1.TopToolStripPanel.Controls.Add(this.MainToolStrip);
			// 
			// SplitContainer1
			// 
			this.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
			this.SplitContainer1.Location = new System.Drawing.Point(0, 0);
			this.SplitContainer1.Name = "SplitContainer1";
			// 
			// SplitContainer1.Panel1
			// 
			this.SplitContainer1.Panel1.Controls.Add(this.TreeView1);
			this.SplitContainer1.Size = new System.Drawing.Size(438, 193);
			this.SplitContainer1.SplitterDistance = 220;
			this.SplitContainer1.TabIndex = 0;
			// 
			// TreeView1
			// 
			this.TreeView1.AllowDrop = true;
			this.TreeView1.BackColor = System.Drawing.SystemColors.Window;
			this.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.TreeView1.DTBackColor = System.Drawing.SystemColors.Window;
			this.TreeView1.HideSelection = false;
			this.TreeView1.Location = new System.Drawing.Point(0, 0);
			this.TreeView1.Name = "TreeView1";
			this.TreeView1.Size = new System.Drawing.Size(220, 193);
			this.TreeView1.TabIndex = 0;
			this.TreeView1.BeforeSelect += new System.Windows.Forms.TreeViewCancelEventHandler(this.TreeView1_BeforeSelect);
			// 
			// MainMenuStrip
			// 
			this.MainMenuStrip.Dock = System.Windows.Forms.DockStyle.None;
			this.MainMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.FileMenu,
            this.EditMenu,
            this.HelpMenu});
			this.MainMenuStrip.Location = new System.Drawing.Point(0, 0);
			this.MainMenuStrip.Name = "MainMenuStrip";
			this.MainMenuStrip.Size = new System.Drawing.Size(438, 24);
			this.MainMenuStrip.TabIndex = 0;
			this.MainMenuStrip.Text = "MenuStrip1";
			// 
			// FileMenu
			// 
			this.FileMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.FileNewMenu,
            this.FileOpenMenu,
            this.FileSaveMenu,
            this.FileSaveAsMenu,
            this.Sep1,
            this.PageSetupMenu,
            this.PrintPreviewMenu,
            this.PrintMenu,
            this.Sep2,
            this.ExitMenu});
			this.FileMenu.Name = "FileMenu";
			this.FileMenu.Size = new System.Drawing.Size(46, 20);
			this.FileMenu.Text = "Datei";
			// 
			// FileNewMenu
			// 
			this.FileNewMenu.Name = "FileNewMenu";
			this.FileNewMenu.Size = new System.Drawing.Size(157, 22);
			this.FileNewMenu.Text = "Neu";
			// 
			// FileOpenMenu
			// 
			this.FileOpenMenu.Name = "FileOpenMenu";
			this.FileOpenMenu.Size = new System.Drawing.Size(157, 22);
			this.FileOpenMenu.Text = "Öffnen";
			// 
			// FileSaveMenu
			// 
			this.FileSaveMenu.Name = "FileSaveMenu";
			this.FileSaveMenu.Size = new System.Drawing.Size(157, 22);
			this.FileSaveMenu.Text = "Speichern";
			// 
			// FileSaveAsMenu
			// 
			this.FileSaveAsMenu.Name = "FileSaveAsMenu";
			this.FileSaveAsMenu.Size = new System.Drawing.Size(157, 22);
			this.FileSaveAsMenu.Text = "Speichern unter";
			// 
			// Sep1
			// 
			this.Sep1.Name = "Sep1";
			this.Sep1.Size = new System.Drawing.Size(154, 6);
			// 
			// PageSetupMenu
			// 
			this.PageSetupMenu.Name = "PageSetupMenu";
			this.PageSetupMenu.Size = new System.Drawing.Size(157, 22);
			this.PageSetupMenu.Text = "Seite einrichten";
			// 
			// PrintPreviewMenu
			// 
			this.PrintPreviewMenu.Name = "PrintPreviewMenu";
			this.PrintPreviewMenu.Size = new System.Drawing.Size(157, 22);
			this.PrintPreviewMenu.Text = "Druckvorschau";
			// 
			// PrintMenu
			// 
			this.PrintMenu.Name = "PrintMenu";
			this.PrintMenu.Size = new System.Drawing.Size(157, 22);
			this.PrintMenu.Text = "Drucken";
			// 
			// Sep2
			// 
			this.Sep2.Name = "Sep2";
			this.Sep2.Size = new System.Drawing.Size(154, 6);
			// 
			// ExitMenu
			// 
			this.ExitMenu.Name = "ExitMenu";
			this.ExitMenu.Size = new System.Drawing.Size(157, 22);
			this.ExitMenu.Text = "Beenden";
			// 
			// EditMenu
			// 
			this.EditMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.EditCopy,
            this.EditSep,
            this.EditOptions});
			this.EditMenu.Name = "EditMenu";
			this.EditMenu.Size = new System.Drawing.Size(75, 20);
			this.EditMenu.Text = "Bearbeiten";
			// 
			// EditCopy
			// 
			this.EditCopy.Name = "EditCopy";
			this.EditCopy.Size = new System.Drawing.Size(145, 22);
			this.EditCopy.Text = "Kopieren";
			// 
			// EditSep
			// 
			this.EditSep.Name = "EditSep";
			this.EditSep.Size = new System.Drawing.Size(142, 6);
			// 
			// EditOptions
			// 
			this.EditOptions.Name = "EditOptions";
			this.EditOptions.Size = new System.Drawing.Size(145, 22);
			this.EditOptions.Text = "Einstellungen";
			// 
			// HelpMenu
			// 
			this.HelpMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.HelpContents,
            this.HelpIndex,
            this.HelpSearch,
            this.HelpSep,
            this.AboutMenu});
			this.HelpMenu.Name = "HelpMenu";
			this.HelpMenu.Size = new System.Drawing.Size(44, 20);
			this.HelpMenu.Text = "Hilfe";
			// 
			// HelpContents
			// 
			this.HelpContents.Name = "HelpContents";
			this.HelpContents.Size = new System.Drawing.Size(113, 22);
			this.HelpContents.Text = "Inhalt";
			// 
			// HelpIndex
			// 
			this.HelpIndex.Name = "HelpIndex";
			this.HelpIndex.Size = new System.Drawing.Size(113, 22);
			this.HelpIndex.Text = "Index";
			// 
			// HelpSearch
			// 
			this.HelpSearch.Name = "HelpSearch";
			this.HelpSearch.Size = new System.Drawing.Size(113, 22);
			this.HelpSearch.Text = "Suchen";
			// 
			// HelpSep
			// 
			this.HelpSep.Name = "HelpSep";
			this.HelpSep.Size = new System.Drawing.Size(110, 6);
			// 
			// AboutMenu
			// 
			this.AboutMenu.Name = "AboutMenu";
			this.AboutMenu.Size = new System.Drawing.Size(113, 22);
			this.AboutMenu.Text = "Über..";
			// 
			// MainToolStrip
			// 
			this.MainToolStrip.Dock = System.Windows.Forms.DockStyle.None;
			this.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.MainToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.FileNewTool,
            this.FileOpenTool,
            this.FileSaveTool,
            this.PrintTool,
            this.PrintPreviewTool,
            this.ToolSep1,
            this.RefreshTool,
            this.BackwardTool,
            this.ForwardTool,
            this.FavouritesTool,
            this.ToolSep2,
            this.toolZoomMenu,
            this.ExportExcelTool,
            this.ExportWordTool});
			this.MainToolStrip.Location = new System.Drawing.Point(0, 24);
			this.MainToolStrip.Name = "MainToolStrip";
			this.MainToolStrip.Size = new System.Drawing.Size(438, 25);
			this.MainToolStrip.Stretch = true;
			this.MainToolStrip.TabIndex = 1;
			// 
			// FileNewTool
			// 
			this.FileNewTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.FileNewTool.Image = ((System.Drawing.Image)(resources.GetObject("FileNewTool.Image")));
			this.FileNewTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.FileNewTool.Name = "FileNewTool";
			this.FileNewTool.Size = new System.Drawing.Size(23, 22);
			this.FileNewTool.Text = "ToolStripButton1";
			this.FileNewTool.ToolTipText = "Neue Datei";
			// 
			// FileOpenTool
			// 
			this.FileOpenTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.FileOpenTool.Image = ((System.Drawing.Image)(resources.GetObject("FileOpenTool.Image")));
			this.FileOpenTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.FileOpenTool.Name = "FileOpenTool";
			this.FileOpenTool.Size = new System.Drawing.Size(23, 22);
			this.FileOpenTool.Text = "ToolStripButton2";
			this.FileOpenTool.ToolTipText = "Datei Öffnen";
			// 
			// FileSaveTool
			// 
			this.FileSaveTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.FileSaveTool.Image = ((System.Drawing.Image)(resources.GetObject("FileSaveTool.Image")));
			this.FileSaveTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.FileSaveTool.Name = "FileSaveTool";
			this.FileSaveTool.Size = new System.Drawing.Size(23, 22);
			this.FileSaveTool.Text = "ToolStripButton3";
			this.FileSaveTool.ToolTipText = "Speichern";
			// 
			// PrintTool
			// 
			this.PrintTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.PrintTool.Image = ((System.Drawing.Image)(resources.GetObject("PrintTool.Image")));
			this.PrintTool.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.PrintTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.PrintTool.Name = "PrintTool";
			this.PrintTool.Size = new System.Drawing.Size(23, 22);
			this.PrintTool.Text = "ToolStripButton4";
			this.PrintTool.ToolTipText = "Drucken";
			// 
			// PrintPreviewTool
			// 
			this.PrintPreviewTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.PrintPreviewTool.Image = ((System.Drawing.Image)(resources.GetObject("PrintPreviewTool.Image")));
			this.PrintPreviewTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.PrintPreviewTool.Name = "PrintPreviewTool";
			this.PrintPreviewTool.Size = new System.Drawing.Size(23, 22);
			this.PrintPreviewTool.Text = "ToolStripButton7";
			this.PrintPreviewTool.ToolTipText = "Seitenansicht";
			// 
			// ToolSep1
			// 
			this.ToolSep1.Name = "ToolSep1";
			this.ToolSep1.Size = new System.Drawing.Size(6, 25);
			// 
			// RefreshTool
			// 
			this.RefreshTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.RefreshTool.Image = ((System.Drawing.Image)(resources.GetObject("RefreshTool.Image")));
			this.RefreshTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.RefreshTool.Name = "RefreshTool";
			this.RefreshTool.Size = new System.Drawing.Size(23, 22);
			this.RefreshTool.Text = "ToolStripButton6";
			this.RefreshTool.ToolTipText = "Ansicht Aktualisieren";
			// 
			// BackwardTool
			// 
			this.BackwardTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.BackwardTool.Image = ((System.Drawing.Image)(resources.GetObject("BackwardTool.Image")));
			this.BackwardTool.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.BackwardTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.BackwardTool.Name = "BackwardTool";
			this.BackwardTool.Size = new System.Drawing.Size(32, 22);
			this.BackwardTool.Text = "ToolStripSplitButton1";
			this.BackwardTool.ToolTipText = "Zurück";
			// 
			// ForwardTool
			// 
			this.ForwardTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.ForwardTool.Image = ((System.Drawing.Image)(resources.GetObject("ForwardTool.Image")));
			this.ForwardTool.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.ForwardTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.ForwardTool.Name = "ForwardTool";
			this.ForwardTool.Size = new System.Drawing.Size(32, 22);
			this.ForwardTool.Text = "ToolStripSplitButton2";
			this.ForwardTool.ToolTipText = "Vor";
			// 
			// FavouritesTool
			// 
			this.FavouritesTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.FavouritesTool.Image = ((System.Drawing.Image)(resources.GetObject("FavouritesTool.Image")));
			this.FavouritesTool.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.FavouritesTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.FavouritesTool.Name = "FavouritesTool";
			this.FavouritesTool.Size = new System.Drawing.Size(29, 22);
			this.FavouritesTool.Text = "ToolStripSplitButton3";
			this.FavouritesTool.ToolTipText = "Lesezeichen";
			// 
			// ToolSep2
			// 
			this.ToolSep2.Name = "ToolSep2";
			this.ToolSep2.Size = new System.Drawing.Size(6, 25);
			// 
			// toolZoomMenu
			// 
			this.toolZoomMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolZoomMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolZoomIn2,
            this.toolZoomOut2,
            this.toolStripSeparator8,
            this.toolZoomPagewidth,
            this.toolZoomWholePage,
            this.toolStripSeparator7,
            this.toolZoom400,
            this.toolZoom300,
            this.toolZoom200,
            this.toolZoom150,
            this.toolZoom100,
            this.toolZoom75,
            this.toolZoom50,
            this.toolZoom25,
            this.toolZoomCustom});
			this.toolZoomMenu.Image = ((System.Drawing.Image)(resources.GetObject("toolZoomMenu.Image")));
			this.toolZoomMenu.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolZoomMenu.Name = "toolZoomMenu";
			this.toolZoomMenu.Size = new System.Drawing.Size(32, 22);
			this.toolZoomMenu.Text = "toolStripSplitButton1";
			this.toolZoomMenu.ToolTipText = "Zoom";
			// 
			// toolZoomIn2
			// 
			this.toolZoomIn2.Name = "toolZoomIn2";
			this.toolZoomIn2.Size = new System.Drawing.Size(160, 22);
			this.toolZoomIn2.Text = "Zoom-In x 2";
			// 
			// toolZoomOut2
			// 
			this.toolZoomOut2.Name = "toolZoomOut2";
			this.toolZoomOut2.Size = new System.Drawing.Size(160, 22);
			this.toolZoomOut2.Text = "Zoom-Out x 2";
			// 
			// toolStripSeparator8
			// 
			this.toolStripSeparator8.Name = "toolStripSeparator8";
			this.toolStripSeparator8.Size = new System.Drawing.Size(157, 6);
			// 
			// toolZoomPagewidth
			// 
			this.toolZoomPagewidth.Name = "toolZoomPagewidth";
			this.toolZoomPagewidth.Size = new System.Drawing.Size(160, 22);
			this.toolZoomPagewidth.Text = "Seitenbreite";
			// 
			// toolZoomWholePage
			// 
			this.toolZoomWholePage.Name = "toolZoomWholePage";
			this.toolZoomWholePage.Size = new System.Drawing.Size(160, 22);
			this.toolZoomWholePage.Text = "Ganze Seite";
			// 
			// toolStripSeparator7
			// 
			this.toolStripSeparator7.Name = "toolStripSeparator7";
			this.toolStripSeparator7.Size = new System.Drawing.Size(157, 6);
			// 
			// toolZoom400
			// 
			this.toolZoom400.Name = "toolZoom400";
			this.toolZoom400.Size = new System.Drawing.Size(160, 22);
			this.toolZoom400.Text = "400%";
			// 
			// toolZoom300
			// 
			this.toolZoom300.Name = "toolZoom300";
			this.toolZoom300.Size = new System.Drawing.Size(160, 22);
			this.toolZoom300.Text = "300%";
			// 
			// toolZoom200
			// 
			this.toolZoom200.Name = "toolZoom200";
			this.toolZoom200.Size = new System.Drawing.Size(160, 22);
			this.toolZoom200.Text = "200%";
			// 
			// toolZoom150
			// 
			this.toolZoom150.Name = "toolZoom150";
			this.toolZoom150.Size = new System.Drawing.Size(160, 22);
			this.toolZoom150.Text = "150%";
			// 
			// toolZoom100
			// 
			this.toolZoom100.Name = "toolZoom100";
			this.toolZoom100.Size = new System.Drawing.Size(160, 22);
			this.toolZoom100.Text = "100%";
			// 
			// toolZoom75
			// 
			this.toolZoom75.Name = "toolZoom75";
			this.toolZoom75.Size = new System.Drawing.Size(160, 22);
			this.toolZoom75.Text = "75%";
			// 
			// toolZoom50
			// 
			this.toolZoom50.Name = "toolZoom50";
			this.toolZoom50.Size = new System.Drawing.Size(160, 22);
			this.toolZoom50.Text = "50%";
			// 
			// toolZoom25
			// 
			this.toolZoom25.Name = "toolZoom25";
			this.toolZoom25.Size = new System.Drawing.Size(160, 22);
			this.toolZoom25.Text = "25%";
			// 
			// toolZoomCustom
			// 
			this.toolZoomCustom.Font = new System.Drawing.Font("Segoe UI", 9F);
			this.toolZoomCustom.Name = "toolZoomCustom";
			this.toolZoomCustom.Size = new System.Drawing.Size(100, 23);
			// 
			// ExportExcelTool
			// 
			this.ExportExcelTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.ExportExcelTool.Image = ((System.Drawing.Image)(resources.GetObject("ExportExcelTool.Image")));
			this.ExportExcelTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.ExportExcelTool.Name = "ExportExcelTool";
			this.ExportExcelTool.Size = new System.Drawing.Size(23, 22);
			this.ExportExcelTool.Text = "Nach Excel Exportieren";
			// 
			// ExportWordTool
			// 
			this.ExportWordTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.ExportWordTool.Image = ((System.Drawing.Image)(resources.GetObject("ExportWordTool.Image")));
			this.ExportWordTool.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.ExportWordTool.Name = "ExportWordTool";
			this.ExportWordTool.Size = new System.Drawing.Size(23, 22);
			this.ExportWordTool.Text = "Nach Word Exportieren";
			this.ExportWordTool.ToolTipText = "Nach Word Exportieren";
			// 
			// ImageList1
			// 
			this.ImageList1.Images.AddRange(Evdavik.Commands.Properties.Resources.Placeholders(4)); // the stored ImageList1.ImageStream is not available: plain placeholder images
			this.ImageList1.TransparentColor = System.Drawing.Color.Transparent;
			this.ImageList1.Images.SetKeyName(0, "eins");
			this.ImageList1.Images.SetKeyName(1, "zwei");
			this.ImageList1.Images.SetKeyName(2, "drei");
			this.ImageList1.Images.SetKeyName(3, "vier");
			// 
			// PagedFrameWindow
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(438, 264);
			this.Controls.Add(this.ToolStripContainer1);
			this.Name = "PagedFrameWindow";
			this.Text = "Form1";
			this.ToolStripContainer1.BottomToolStripPanel.ResumeLayout(false);
			this.ToolStripContainer1.BottomToolStripPanel.PerformLayout();
			this.ToolStripContainer1.ContentPanel.ResumeLayout(false);
			this.ToolStripContainer1.TopToolStripPanel.ResumeLayout(false);
			this.ToolStripContainer1.TopToolStripPanel.PerformLayout();
			this.ToolStripContainer1.ResumeLayout(false);
			this.ToolStripContainer1.PerformLayout();
			this.SplitContainer1.Panel1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).EndInit();
			this.SplitContainer1.ResumeLayout(false);
			this.MainMenuStrip.ResumeLayout(false);
			this.MainMenuStrip.PerformLayout();
			this.MainToolStrip.ResumeLayout(false);
			this.MainToolStrip.PerformLayout();
			this.ResumeLayout(false);

		}
		private System.ComponentModel.IContainer components;
		protected internal System.Windows.Forms.StatusStrip StatusStrip1;
		internal System.Windows.Forms.ToolStripContainer ToolStripContainer1;
		internal System.Windows.Forms.ToolStripMenuItem FileNewMenu;
		internal System.Windows.Forms.ToolStripMenuItem FileOpenMenu;
		internal System.Windows.Forms.ToolStripMenuItem FileSaveMenu;
		internal System.Windows.Forms.ToolStripMenuItem FileSaveAsMenu;
		internal System.Windows.Forms.ToolStripSeparator Sep1;
		internal System.Windows.Forms.ToolStripMenuItem PrintPreviewMenu;
		internal System.Windows.Forms.ToolStripMenuItem PrintMenu;
		internal System.Windows.Forms.ToolStripSeparator Sep2;
		internal System.Windows.Forms.ToolStripMenuItem EditMenu;
		internal System.Windows.Forms.ToolStripMenuItem AboutMenu;
		internal System.Windows.Forms.ToolStrip MainToolStrip;
		internal System.Windows.Forms.ToolStripButton FileNewTool;
		internal System.Windows.Forms.ToolStripButton FileOpenTool;
		internal System.Windows.Forms.ToolStripButton FileSaveTool;
		internal System.Windows.Forms.ToolStripButton PrintTool;
		internal System.Windows.Forms.ToolStripButton PrintPreviewTool;
		internal System.Windows.Forms.ToolStripSeparator ToolSep1;
		internal System.Windows.Forms.ToolStripButton RefreshTool;
		internal System.Windows.Forms.ToolStripSplitButton BackwardTool;
		internal System.Windows.Forms.ToolStripSplitButton ForwardTool;
		private System.Windows.Forms.ToolStripMenuItem toolZoomIn2;
		private System.Windows.Forms.ToolStripMenuItem toolZoomOut2;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
		private System.Windows.Forms.ToolStripMenuItem toolZoomPagewidth;
		private System.Windows.Forms.ToolStripMenuItem toolZoomWholePage;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
		private System.Windows.Forms.ToolStripMenuItem toolZoom400;
		private System.Windows.Forms.ToolStripMenuItem toolZoom300;
		private System.Windows.Forms.ToolStripMenuItem toolZoom200;
		private System.Windows.Forms.ToolStripMenuItem toolZoom150;
		private System.Windows.Forms.ToolStripMenuItem toolZoom100;
		private System.Windows.Forms.ToolStripMenuItem toolZoom75;
		private System.Windows.Forms.ToolStripMenuItem toolZoom50;
		private System.Windows.Forms.ToolStripMenuItem toolZoom25;
		private System.Windows.Forms.ToolStripTextBox toolZoomCustom;
		internal System.Windows.Forms.ImageList ImageList1;
		public DDT.DragDropTreeView TreeView1;
		/// <summary>
		/// Protected so derived windows can reach the panels that SetDetails rearranges.
		/// </summary>
		protected System.Windows.Forms.SplitContainer SplitContainer1;
		private System.Windows.Forms.ToolStripMenuItem HelpContents;
		private System.Windows.Forms.ToolStripMenuItem HelpIndex;
		private System.Windows.Forms.ToolStripMenuItem HelpSearch;
		private System.Windows.Forms.ToolStripMenuItem EditCopy;
		private System.Windows.Forms.ToolStripSeparator EditSep;
		private System.Windows.Forms.ToolStripMenuItem EditOptions;
		public System.Windows.Forms.MenuStrip MainMenuStrip;
		public System.Windows.Forms.ToolStripMenuItem HelpMenu;
		public System.Windows.Forms.ToolStripSplitButton toolZoomMenu;
		public System.Windows.Forms.ToolStripSeparator ToolSep2;
		public System.Windows.Forms.ToolStripSeparator HelpSep;
		public System.Windows.Forms.ToolStripMenuItem FileMenu;
		public System.Windows.Forms.ToolStripMenuItem ExitMenu;
		public System.Windows.Forms.ToolStripMenuItem PageSetupMenu;
		private System.Windows.Forms.ToolStripButton ExportExcelTool;
		public System.Windows.Forms.ToolStripDropDownButton FavouritesTool;
		private System.Windows.Forms.ToolStripButton ExportWordTool;
	}
}
