/*
 * Acts as the application's main-window controller and keeps shared services in Central. The
 * static constructor registers a factory for each core service: the current document, commands,
 * print manager, navigator, options pages, settings, environment and translator. Each Program
 * instance then registers itself under ProgramKey, binds print, export and copy commands, and
 * subscribes to navigation and exit events. Setting MW attaches a PagedFrameWindow, wires
 * document, rename and selection events, and builds the detail panel. Closing and RequestExit both
 * ask the document handler to save, or to allow discarding, before the application ends. Most Init
 * and start methods are empty virtual hooks for derived classes.
 */
using System;
using System.Globalization;
using Evdavik;
using Evdavik.AppComposition.Facility;
using Evdavik.AppComposition.Markup;
using Evdavik.AppComposition.Modules;
using Evdavik.BasicApp;
using Evdavik.Commands;
using Evdavik.Commands.FavHistNav;
using Evdavik.Documents;
using Evdavik.Framework.Environment;
using Evdavik.GlobalRes;
using Evdavik.Infrastructure;
using Evdavik.Intern;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Evdavik.Infrastructure.Attributes;
using Evdavik.AppComposition;

using PrintManager = Evdavik.BasicApp.PrintManager;
namespace NavBase
{
    public partial class Program : IMainWindow
    {
        [ExternalSwitch("Application Update Code", Category = "Application")]
        public static string Updatecode;

        [ExternalSwitch("Online Update", Category = "Application")]
        public static bool OnlineUpdate = false;

        [ExternalSwitch("Online Lizenzprüfung", Category = "Application")]
        public static bool OnlineLicense = false;

        /// <summary>
        /// The switch is addressed by the explicit full name given here, not by this class's own
        /// member name.
        /// </summary>
        [ExternalSwitch("Dateinamenserweiterung '.txt'", ExplicitFullName = "Evdavik.BasicApp.BaseMainWindow.DefaultExtension")]
        public static string DefaultExtension { get; set; }

        [ExternalSwitch("Name für neue Datei", Native = true, ExplicitFullName = "Evdavik.BasicApp.BaseMainWindow.DefaultFilename")]
        public static string DefaultFilename { get; set; }

        private static string m_AppName;

        [ExternalSwitch("Application Name", Native = true, ExplicitFullName = "Evdavik.BasicApp.BaseMainWindow.AppName")]
        public static string AppName { get { return m_AppName; } set { m_AppName = value; } }

        /// <summary>
        /// These typed keys are made from plain strings and are used with Central.Instance.Get. The
        /// static constructor gives factories for the command, print, navigator and options-page
        /// keys, and the instance constructor fills ProgramKey.
        /// </summary>
        public static readonly CentralKey<Program> ProgramKey = "Program";
        public static readonly CentralKey<OptionsPageManager> OptionsPageManagerKey = "OptionspageManager";
        public static readonly CentralKey<DocumentHandler> DocumentHandlerKey = "DocumentHandler";
        public static readonly CentralKey<DocumentStreamer> DocumentStreamerKey = "DocumentStreamer";
        public static readonly CentralKey<CommandAgent> CommandsKey = "Commands";
        public static readonly CentralKey<PrintManager> PrintManagerKey = "PrintManager";
        public static readonly CentralKey<NavigationGovernor> NavigatorKey = "Navigator";
        public static readonly CentralKey<FormNode> CurrentNodeKey = "CurrentNode";
        /// <summary>
        /// Each call reads the current document from Central again, so the value follows document
        /// changes without being cached.
        /// </summary>
        public static IDocument CurrentDocument { get { return Central.Instance.CurrentDocumentInformation().Document; } }
        /// <summary>
        /// The cast relies on the static constructor registering a CurrentDocument factory for the
        /// document-information key.
        /// </summary>
        public static CurrentDocument CurrentDocumentInformation { get { return (CurrentDocument)Central.Instance.CurrentDocumentInformation(); } }
        /// <summary>
        /// Shows "unbenannt" when the document has no file info yet, for example a new document
        /// that has never been saved.
        /// </summary>
        public static String CurrentDocumentName { get { return CurrentDocumentInformation.CurrentFileInfo?.Name ?? "unbenannt"; } }
        protected static NodeResolver NodeResolver;

        private CurrentDocument m_currentDocument;
        protected CommandAgent m_commands;
        protected NavigationGovernor m_navigator;
        protected PrintManager m_printmanager;
        private Export m_excel;
        public bool abort = false;

        /// <summary>
        /// Runs before any Program member is used, so the instance constructor's Get calls for
        /// commands, print manager and navigator already have factories to draw on.
        /// </summary>
        static Program()
        {
            var c = Central.Instance;
            c.SetInformation(new StandaloneServiceInformation<IDocumentInformation>(Evdavik.Documents.Only.CurrentDocumentInformation, () => new CurrentDocument()));
            c.SetInformation(new StandaloneServiceInformation<CommandAgent>(CommandsKey, () => new CommandAgent()));
            c.SetInformation(new StandaloneServiceInformation<PrintManager>(PrintManagerKey, () => new PrintManager()));
            c.SetInformation(new StandaloneServiceInformation<NavigationGovernor>(NavigatorKey, () => new NavigationGovernor()));
            c.SetInformation(new StandaloneServiceInformation<OptionsPageManager>(OptionsPageManagerKey, () => new OptionsPageManager()));
            c.SetInformation(new StandaloneServiceInformation<ISettingsRegister>(My.SettingsRegister, () => new My()));
            // The environment service takes the executable path, product version and culture from
            // Application at the moment the factory runs.
            c.SetInformation(new StandaloneServiceInformation<IAppEnvironment>(Evdavik.Framework.Environment.Only.AppEnvironmentKey, () => new AppEnvironment
            {
                ExecutablePath = Application.ExecutablePath,
                ProductVersion = Application.ProductVersion,
                CurrentCulture = Application.CurrentCulture
            }));
            c.SetInformation(new StandaloneServiceInformation<ILocalizeString>(Sole.Translator, () => new DesignTimeStrings()));
        }

        #region client requests

        public FormNode CurrentNode
        {
            get
            {
                // Casts whatever node the navigator holds as current, so every navigated node must
                // be a FormNode.
                return (FormNode)Central.Instance.Get(NavigatorKey).Current;
            }
        }

        protected HelpManager m_help;

        public HelpManager Help { get { return m_help; } }

        protected string m_helpfile;

        public virtual string helpfile
        {
            get
            {
                // Null means the help file has not been looked up yet; an empty string means it
                // was looked up and nothing usable was found, so the lookup never runs twice.
                if (m_helpfile == null)
                {
                    m_helpfile = configfile.filename(new SettingsKey<string>("helpfile"));
                    if (m_helpfile == null)
                        m_helpfile = "";
                    else
                    {
                        // With "help.chm" configured and a German UI culture, "help.de.chm" is
                        // tried first, then "help.chm"; the full path of the first file that
                        // exists is kept, otherwise "".
                        var f = NativeFile(m_helpfile);
                        if (f.Exists)
                            m_helpfile = f.FullName;
                        else
                            m_helpfile = "";
                    }
                }
                return m_helpfile;
            }
        }

        public static Form MainWindow { get { return Central.Instance.Get(ProgramKey).MW; } }

        protected virtual FileInfo NativeFile(string requestedfile)
        {
            var f = OtherCultureFile(requestedfile, Thread.CurrentThread.CurrentUICulture);
            if (f.Exists)
                return f;
            return new FileInfo(requestedfile);
        }

        protected virtual FileInfo OtherCultureFile(string requestedfile, CultureInfo culture)
        {
            // For "C:\app\help.chm" and culture fr-FR this builds "C:\app\help.fr.chm": the
            // two-letter language code goes between the base name and the extension.
            return new FileInfo(Path.Combine(Path.GetDirectoryName(requestedfile),
                Path.GetFileNameWithoutExtension(requestedfile) + "." + culture.TwoLetterISOLanguageName.ToLower() + Path.GetExtension(requestedfile)));
        }

        #endregion

        public static void LoadAppSetup(AppSetup setup)
        {
            // Modules load first because LoadSwitches only applies switches when Central holds a
            // YLoadedModules under AppSetup.LoadedModules.
            LoadModules(setup.Modules);
            LoadSwitches(setup.Switches);
        }

        public static void LoadModules(IEnumerable<AppModule> modules)
        {
            // A null module list leaves nothing loaded and registers no loader service.
            if (modules == null)
                return;

            var thisdir = Path.GetDirectoryName(Application.ExecutablePath);

            var list = new List<AssName>();

            // The list joins the assemblies the setup asks for with every non-dynamic assembly
            // already in the AppDomain; dynamic ones are left out.
            list.AddRange(from module in modules
                          select new AssName(module.assemblyname));

            list.AddRange(from ass in AppDomain.CurrentDomain.GetAssemblies()
                          where ass.IsDynamic == false
                          select new AssName(ass));

            YModuleLoader mail = new YModuleLoader();
            mail.Load(list, thisdir);

            // The loader's result is published through Central once loading has finished.
            Central.Instance.SetInformation(mail.GetLoaderService());
        }

        public static void LoadSwitches(IEnumerable<AppSwitch> switches)
        {
            // A null switch list, or no YLoadedModules in Central, makes this a silent no-op.
            if (switches == null)
                return;

            var loaded = Central.Instance.Get(AppSetup.LoadedModules) as YLoadedModules;
            if (loaded != null)
            {
                var available = loaded.GetSwitches();
                foreach (var sw in switches)
                {
                    FacilitySwitch found;
                    // A switch is applied only when its name is one of the available switches;
                    // unknown names are skipped without an error.
                    if (available.TryGetValue(sw.Name, out found))
                        sw.Apply(found.member);
                }
            }
        }

        public Program()
        {
            var servicen = Central.Instance;
            // Registering first lets code that reads ProgramKey, such as the static MainWindow
            // property, reach this instance.
            servicen.Set(ProgramKey, this);

            // This replaces any AppName that was set before construction, including one set
            // through its switch.
            AppName = Application.ProductName;
            Application.ApplicationExit += OnExit;

            var printmanager = servicen.Get(PrintManagerKey);
            var commands = servicen.Get(CommandsKey);
            commands.CommandException += OnCommandException;

            // These command names must match the ones UpdateCommands and CreateMenuItem look up,
            // such as "EditCopy" and "ExcelExport".
            commands.SetCommand("FilePrint", printmanager.CmdPrint);
            commands.SetCommand("FilePrintPreview", printmanager.CmdPrintPreview);
            commands.SetCommand("FilePageSetup", printmanager.CmdPageSetup);

            m_excel = new Export(this);
            commands.SetCommand("ExcelExport", m_excel.CmdExcelExport);
            commands.SetCommand("WordExport", m_excel.CmdWordExport);

            commands.SetCommand("EditCopy", CmdEditCopy);

            var navigator = servicen.Get(NavigatorKey);

            if (navigator != null)
            {
                navigator.AfterNavigation += OnAfterNavigation;
                navigator.BeforeNavigation += OnBeforeNavigation;
            }

            // The help file path is resolved here, when the help manager is created, and MW later
            // relies on Help being non-null.
            m_help = new HelpManager() { helpfile = helpfile };
            m_help.AddCommands(commands);
        }

        public void CmdRefresh()
        {
            CurrentNode?.Refresh();
        }

        public void CmdRequestExit()
        {
            RequestExit();
        }

        #region IMainWindow members

        #region events

        protected void OnClosing(object sender, CancelEventArgs args)
        {
            var manager = Central.Instance.Get(DocumentHandlerKey);
            // With SaveOnExit the document is saved and the close always proceeds. Otherwise the
            // close is cancelled when CanDiscard returns false.
            if (!manager.SaveOnExit)
            {
                args.Cancel = !manager.CanDiscard();
            }
            else
                manager.CmdFileSave();
        }

        protected void OnCurrentDocumentChanged(IDocumentInformation sender)
        {
            DoBuildTree();
        }

        public virtual bool navigationright => false;

        public virtual void OnExit(object sender, System.EventArgs e)
        {
            // Exceptions are swallowed so that a failure while shutting down the document handler
            // or saving settings cannot stop the exit.
            try
            {
                Central.Instance.Get(DocumentHandlerKey)?.OnExit();
                Central.Instance.Get(My.SettingsRegister).ApplicationSettings?.Save();
            }
            catch (Exception) { }
        }

        public void OnMainWindowLoad(object sender, System.EventArgs e)
        {
            // The splash is removed before activation so that the main window comes to the front.
            EndSplash();
            MW.Activate();
        }

        protected void OnNodeRenamed(FormNode sender)
        {
            // Only a rename of the node now shown refreshes the heading; renames of other nodes
            // are ignored.
            if (sender == CurrentNode)
                UpdateHeading();
        }

        protected virtual void UpdateWindowCaption(IDocumentInformation sender)
        {
            FileInfo namefile = ((CurrentDocument)Central.Instance.CurrentDocumentInformation()).CurrentFileInfo;

            if (namefile != null)
            {
                // For an open file "data.xml" the caption becomes "AppName - data.xml"; with no
                // file it is the application name alone.
                MainWindow.Text = AppName + " - " + namefile.Name;
            }
            else
            {
                MainWindow.Text = AppName;
            }
            UpdateWindowCaptionExtension();
        }

        protected virtual void UpdateWindowCaptionExtension()
        {
        }
        #endregion

        #region initialization handler

        public virtual void startsplash()
        {
        }

        public virtual void startup()
        {
        }

        public virtual void InitCulture()
        {
        }

        public virtual void InitVersion()
        {
        }

        public virtual void InitColors()
        {
            Evdavik.BaseCtrl.BaseControl.FromColor = System.Drawing.Color.AliceBlue;
            Evdavik.BaseCtrl.BaseControl.ToColor = System.Drawing.Color.LightSkyBlue;
            Evdavik.Elements.Table.TableView.DefaultEmptyBackground = System.Drawing.Brushes.LemonChiffon;
            Evdavik.Elements.Table.TableStyles.Regular.fontsize = 8.25f;
            Evdavik.Elements.Table.TableStyles.Regular.bold = false;
            Evdavik.Elements.Table.TableStyles.Regular.TopPadding = 2;
            Evdavik.Elements.Table.TableStyles.Regular.BottomPadding = 2;
            Evdavik.Elements.Table.TableStyles.Title.fontsize = 10f;
            Evdavik.Elements.Table.TableStyles.Regular.align = System.Drawing.ContentAlignment.MiddleRight;
            ChartRenderInfo.FromColor = System.Drawing.Color.Beige;
            ChartRenderInfo.ToColor = System.Drawing.Color.LemonChiffon;
            ChartRenderInfo.FrameColor = System.Drawing.Color.Khaki;
            Evdavik.BaseCtrl.BaseColors.ButtonBackgroundColor = System.Drawing.Color.Lavender;
            Evdavik.BaseCtrl.BaseColors.ButtonForegroundColor = System.Drawing.Color.DarkBlue;
        }

        public virtual void InitDocument(DocTemplate doc)
        {
        }

        public virtual void InitKatalog()
        {
        }

        public virtual void InitManager()
        {
        }

        public virtual void InitModules()
        {
        }

        protected virtual void InitOptionsPages()
        {
        }

        public virtual void EndSplash()
        {
            // Setting splash to null makes repeated calls, from both OnMainWindowLoad and
            // HideSplash, harmless.
            if (splash != null)
            {
                splash.Hide();
                splash.Dispose();
                splash = null;
            }
        }

        #endregion

        #region client services

        public Form MW
        {
            get { return m_mainwindow; }
            // Order matters here: StartWindow creates details before SetDetails uses them, and the
            // cast makes any form that is not a PagedFrameWindow throw.
            set
            {
                m_mainwindow = value;
                StartWindow();
                ((PagedFrameWindow)m_mainwindow).SetDetails(navigationright, details);
                MW.Closing += OnClosing;
                MW.HelpRequested += Help.OnTreeViewHelpRequested;
            }
        }
        private Form m_mainwindow;
        protected System.Windows.Forms.Form splash;

        private int m_wait;

        public void StartWindow()
        {
            // The rename and selection events are static, so these handlers react to every
            // FormNode and RenderedForm, not just those in this window.
            FormNode.Renamed += OnNodeRenamed;
            RenderedForm.SelectionChanged += OnSelectionChanged;
            CurrentDocumentInformation.DocumentInfoChanged += UpdateWindowCaption;
            CurrentDocumentInformation.DocumentChanged += OnCurrentDocumentChanged;
            // The detail panel reuses the single heading control that CreateHeading creates.
            details = new DetailPanel1(CreateHeading(), this);
        }

        public void BeginWaitCursor()
        {
            // Calls nest: two Begin calls set the wait cursor once, and the default cursor comes
            // back only after the second matching End call.
            if (++m_wait == 1)
                MainWindow.Cursor = System.Windows.Forms.Cursors.WaitCursor;
        }

        public void EndWaitCursor()
        {
            // An End call with no matching Begin finds the counter at zero and changes nothing.
            if (m_wait > 0)
                if (--m_wait == 0)
                    MainWindow.Cursor = System.Windows.Forms.Cursors.Default;
        }

        public virtual void HideSplash()
        {
            EndSplash();
        }

        public virtual void IniReg()
        {
        }

        public virtual void prepareprintdocument(HeadedPrintDocument pd)
        {
        }

        public virtual bool RequestExit()
        {
            var dh = Central.Instance.Get(DocumentHandlerKey);
            // With no document handler registered, the exit goes ahead without saving or asking.
            if (dh != null)
                if (dh.SaveOnExit)
                    dh.CmdFileSave();
                else if (!dh.CanDiscard())
                    return false;
            var mw = (PagedFrameWindow)MainWindow;
            mw.SaveSettings();
            // Application.Exit raises ApplicationExit, which runs OnExit through the handler added
            // in the constructor.
            Application.Exit();
            return true;
        }

        public virtual void StartupStep(double percent, string name)
        {
        }

        #endregion

        #endregion

        protected void OnSelectionChanged(RenderedForm sender)
        {
            UpdateCommands(CurrentNode);
        }

        public virtual void UpdateCommands(FormNode newnode)
        {
            // A null node leaves the commands' enabled states as they were.
            if (newnode != null)
            {
                CommandAgent commands = Central.Instance.Get(CommandsKey);
                commands["EditCopy"].Enabled = newnode.Copyable();
                // Excel export is enabled when a table is selected, or when the node contains any
                // table at all.
                commands["ExcelExport"].Enabled = newnode.IsTableSelected() || newnode.ContainsTables();
            }
        }

        public void UpdateHeading()
        {
            heading.Updateheading(CurrentNode, CurrentDocument);
        }

        #region temporäre Commandos

        private forms.Heading heading;

        protected DetailPanel1 details;

        protected System.Windows.Forms.Control CreateHeading()
        {
            // The heading is created once and reused on later calls.
            return heading ?? (heading = new forms.Heading() { BackgroundImage = Evdavik.BaseCtrl.BaseControl.DefaultBackgroundImage });
        }

        protected List<ToolStripMenuItem> ExtraMenuItems;

        protected ToolStripMenuItem CreateMenuItem(string command, string label)
        {
            if (ExtraMenuItems == null)
                ExtraMenuItems = new List<ToolStripMenuItem>();

            var mi = new ToolStripMenuItem(label);
            // An item with an empty command is not bound to any command, but it is still added to
            // ExtraMenuItems.
            if (!string.IsNullOrEmpty(command))
            {
                mi.Tag = command;
                mi.Name = command;
                Central.Instance.Get(CommandsKey)[command].AddItem(mi);
            }

            ExtraMenuItems.Add(mi);
            return mi;
        }

        protected int errorcount;
        protected TreeBuilder m_treebuilder;
        public TreeBuilder Treebuilder
        {
            get { return m_treebuilder; }
        }
        public virtual System.Windows.Forms.TreeView TreeView
        {
            // Like MW, this assumes the main window is a PagedFrameWindow.
            get { return ((PagedFrameWindow)MainWindow).TreeView1; }
        }

        #endregion
    }
}
