/*
 * Binds named menu commands to handler methods and carries out each one against the current
 * document and the central services. Setting Commands registers every handler on the given command
 * agent and then adds a license check. AddCategoryViewer separately registers one viewer command
 * per catalog element. Most handlers read the current document afresh on each call through the doc
 * and rdoc properties, and rdoc rebuilds its cached wrapper whenever another document has become
 * current. Several handlers act only when their modal dialog returns OK, and the selective save
 * restores the document's state in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace StratNav {
    using NavBase;
    using RDoc = Evdavik.Aggr.RDoc;
    using EmptyHandler = Evdavik.Commands.CommandAgent.EmptyHandler;
    using System.Reflection;
    using Evdavik;
    using Evdavik.Services;

    public class RIKOCommands {
        /// <summary>
        /// Cached wrapper around the current document; only the rdoc property assigns it.
        /// </summary>
        RDoc m_rdoc;
        /// <summary>
        /// Created once in the constructor so that its CmdBatchImportExcel method can be registered
        /// as the "BatchImportExcel" handler.
        /// </summary>
        Import.BatchImportExcel m_batch;
        public RIKOCommands() {
            m_batch = new StratNav.Import.BatchImportExcel();
        }
        Evdavik.Commands.CommandAgent m_commands;

        public Evdavik.Commands.CommandAgent Commands {
            get { return m_commands; }
            // Assigning null only stores null and registers nothing; handlers already registered
            // on an earlier agent are left there.
            set {
                m_commands = value;
                if(value != null) {
                    value.SetCommand("HelpAbout", new EmptyHandler(CmdHelpAbout));
                    value.SetCommand("FileSaveWithDate", new EmptyHandler(CmdFileSaveWithDate));
                    value.SetCommand("FileSaveSelective", new EmptyHandler(CmdFileSaveSelective));
                    value.SetCommand("FileLoadSelective", new EmptyHandler(CmdFileLoadSelective));
                    value.SetCommand("FileGenerateRisk", new EmptyHandler(CmdFileGenerateRisk));
                    value.SetCommand("SimBerater", new EmptyHandler(CmdSimBerater));
                    value.SetCommand("Simulate", new EmptyHandler(CmdSimulate));
                    value.SetCommand("IstImportExcel", new EmptyHandler(CmdIstImportExcel));
                    value.SetCommand("PlanImportExcel", new EmptyHandler(CmdPlanImportExcel));
                    value.SetCommand("BatchImportExcel", new EmptyHandler(m_batch.CmdBatchImportExcel));
                    value.SetCommand("ImportKredite", new EmptyHandler(norlebex.KreditSpiegel.ImportKredite.ImportExcel));
                    value.SetCommand("EditNotes", new EmptyHandler(CmdEditNotes));
                    value.SetCommand("Attachments", new EmptyHandler(CmdAttachments));
                    value.SetCommand("TrendGrafik", new EmptyHandler(CmdTrendGrafik));
                    value.SetCommand("Proxy", new EventHandler(Proxy_Click));
                    value.SetCommand("CheckForUpdate", new EventHandler(CheckForUpdates_Click));
                    value.SetCommand("ReportError", new EventHandler(ReportError_Click));
                    value.SetCommand("FireError", new EventHandler(FireError_Click));
                    value.SetCommand("PlanImportExcel", new EmptyHandler(CmdPlanImportExcel));
                    value.SetCommand("IstImportExcel", new EmptyHandler(CmdIstImportExcel));
                    value.SetCommand("RisikoImport", new EmptyHandler(CmdRisikoImport));
                    value.SetCommand("ChangeConfig", new EventHandler(CmdChangeConfig));
                    value.SetCommand("ChangeConfigStack", new EventHandler(CmdChangeConfigStack));
                    value.SetCommand("Demo", new EventHandler(CmdDemoCommand));
                    value.SetCommand("SaveAsHTML", new EventHandler(CmdSaveAsHTML));
                    value.SetCommand("SimBerater", new EmptyHandler(CmdSimBerater));
                    value.SetCommand("TestNodes", new EmptyHandler(CmdTestNodes));
                    value.SetCommand("TestDocument", new EmptyHandler(CmdTestDocument));
                    // The license check is added after all command registrations above.
                    LicenseClient.AddLicenseCheckIfEnabled(value);
                }
            }
        }

        /// <summary>
        /// Read on each access, so a handler acts on whichever document is current at the time it
        /// runs.
        /// </summary>
        protected Evdavik.Documents.IDocument doc { get { return NavBase.Program.CurrentDocument; } }

        [Evdavik.Infrastructure.Attributes.ExternalSwitch("Impressum Hilfe-Seite", ExplicitFullName = "teldarel.kmu.RIKOCommands.Impressum")]
        public static string Impressum { get; set; }
        protected RDoc rdoc {
            get {
                // The wrapper is reused while it still wraps the current document, compared by
                // reference; a new RDoc is made on first use or after another document became
                // current.
                if(m_rdoc == null || m_rdoc.doc != NavBase.Program.CurrentDocument)
                    m_rdoc = new RDoc(NavBase.Program.CurrentDocument);
                return m_rdoc;
            }
        }
        /// <summary>
        /// Registers "CAT_" plus the element name for each catalog element; each lambda captures
        /// its own item, so each command opens the viewer for its own element.
        /// </summary>
        public static void AddCategoryViewer(Evdavik.Commands.CommandAgent commandAgent) {
            var cat = Evdavik.Services._CentralServices.Catalog(Central.Instance);
            foreach(var item in cat.Elements) {
                commandAgent.SetCommand("CAT_" + item.Name, new EmptyHandler(() => RIKOCommands.CmdConfigViewer(item.Name)));
            }
        }

        private void CheckForUpdates_Click(object sender, EventArgs e) {
            var central = Central.Instance;
            string code = NavBase.Program.Updatecode;
            // Without an update code no query is built, and the user gets the "NoUpdatePrepared"
            // information prompt instead.
            if(!string.IsNullOrEmpty(code)) {
                try {
                    var qy = new Evdavik.InternetUpdate.ProductInfoQuery() {
                        productid = code,

                        configversion = new Evdavik.InternetUpdate.Versioninfo(RIKOProgram.ConfigurationVersion),
                        language = Evdavik.Aggr.GeneralOptions.CurrentInstance.lang,
                        level = 0,
                        license = "",
                        productversion = new Evdavik.InternetUpdate.Versioninfo(Assembly.GetEntryAssembly().GetName().Version),
                        productlicense = new Evdavik.InternetUpdate.License(),

                    };
                    // The license fields of the query are filled from the stored setup options
                    // only when those exist; otherwise productlicense keeps its freshly
                    // constructed values.
                    var st = Evdavik.Services._CentralServices.Settings(Evdavik.Central.Instance).Get<Evdavik.BasicApp.Setupoptions>(RIKOProgram.SetupSettings);
                    if(st != null) {
                        qy.productlicense.company = st.CompanyName;
                        qy.productlicense.license = st.ProductID1;
                        qy.productlicense.user = st.UserName;
                    }
                    Evdavik.InternetUpdate.CheckForUpdate.Run(NavBase.Program.MainWindow, qy,
                        new Evdavik.InternetUpdate.CheckForUpdate.CanDiscard(central.Get<Evdavik.BasicApp.DocumentHandler>(NavBase.Program.DocumentHandlerKey).CanDiscard));
                } catch(Exception ex) {
                    // A failure while building the query or running the check is reported through
                    // the central error handler instead of leaving the click handler.
                    Evdavik.Services._CentralServices.ErrorHandler(central).ReportError(ex);
                }
            } else {
                Evdavik.Services._CentralServices.LocaleConsole(Evdavik.Central.Instance).Prompt("NoUpdatePrepared", Evdavik.ConsoleCategory.Information);
            }
        }
        /// <summary>
        /// Looks up the program object under ProgramKey, casts it to RIKOProgram and asks it to
        /// choose a configuration, passing true.
        /// </summary>
        protected void CmdChangeConfig(object sender, EventArgs e) {
            ((RIKOProgram)Evdavik.Central.Instance.Get(NavBase.Program.ProgramKey)).ChooseConfig(true);
        }
        protected void CmdChangeConfigStack(object sender, EventArgs e) {
            ((RIKOProgram)Evdavik.Central.Instance.Get(NavBase.Program.ProgramKey)).ChooseConfigStack(true);
        }

        /// <summary>
        /// Gathers the attachments of the risk inventory and the insurances into one keyed link
        /// collection and lists them in a dialog. On OK, it deletes each attachment whose key no
        /// longer appears in the edited list.
        /// </summary>
        private void CmdAttachments() {
            var form = new Evdavik.Attachments.AllAttachmentForm() {
                links = new Evdavik.Attachments.AttachmentListe(),
            };
            var links = new Evdavik.Attachments.LinkCollection();
            doc.Risikoinventar().GetAllAttachments(links);
            doc.Versicherungen().GetAllAttachments(links);

            foreach(string key in links.list.Keys)
                form.links.Add(new Evdavik.Attachments.AttLinks(key, links.list[key]));

            var rsf = new Evdavik.Attachments.AllAttachmentRowsetFormatter(form.links, form.HeadedTable1, form.toolbar);
            // On Cancel nothing is read back, updated or deleted.
            if(form.ShowDialog() == DialogResult.OK) {
                // GetData copies the grid contents back into form.links before each entry applies
                // its changes through Update.
                rsf.GetData();
                for(int i = 0; i < form.links.Count; i++)
                    ((Evdavik.Attachments.AttLinks)form.links[i]).Update();
                // Keys are matched case-insensitively. For example, a row removed in the dialog
                // leaves its key unmatched, so Delete removes that attachment, while a link that
                // differs only in case counts as still present.
                foreach(string key in links.list.Keys) {
                    bool found = false;
                    for(int i = 0; i < form.links.Count; i++)
                        if(string.Equals(((Evdavik.Attachments.AttLinks)form.links[i]).link.link, key, StringComparison.OrdinalIgnoreCase))
                            found = true;

                    if(!found)
                        links.list[key].Delete();
                }
            }
        }

        public void CmdDemoCommand(object sender, EventArgs e) {
            Evdavik.Services._CentralServices.LocaleConsole(Evdavik.Central.Instance).Prompt("DemoDisabled", Evdavik.ConsoleCategory.Error);
        }

        /// <summary>
        /// Zeigt eine der bekannten Einstellungscollections, die sich im Katalog befinden, an.
        /// </summary>
        /// <param name="name">Der Name der Einstellung, die angezeigt werden soll. Wird kein Element mit diesem Namen im Katalog gefunden, wird nichts angezeigt.</param>
        private static void CmdConfigViewer(string name) {
            // The element must also be a KatalogElement; an unknown name or another element type
            // shows nothing.
            var item = Evdavik.Services._CentralServices.Catalog(Central.Instance).Elements.FirstOrDefault(x => x.Name == name) as Frame.Katalog.KatalogElement;
            if(item != null)
                new teldarel.uprofil.data.TextViewer() { TextToView = item.XmlText }.ShowDialog();
        }
        private void CmdEditNotes() {
            // The notes file sits in the executable's folder; when it is missing, OpenWrite
            // creates it empty and closes it so that OpenDocument receives an existing path.
            string path = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "notizen.txt");
            var notespath = new FileInfo(path);
            if(!notespath.Exists) {
                notespath.OpenWrite().Close();
            }
            Evdavik.BaseCtrl.DocumentLinkItemHandler.OpenDocument(path);
        }
        private void CmdFileGenerateRisk() {
            var st = Evdavik.Services._CentralServices.Translator(Central.Instance);
            // The question shows the translated "MsgBox.DeletAllRisks" text, and risks and
            // insurances are generated only when the answer is No; the wait cursor is shown during
            // generation and reset afterwards.
            if(Evdavik.Services._CentralServices.Console(Central.Instance).Question(st["MsgBox.DeletAllRisks"], Evdavik.ConsoleResult.Yes | Evdavik.ConsoleResult.No, Evdavik.ConsoleCategory.Question) == Evdavik.ConsoleResult.No) {
                NavBase.Program.MainWindow.Cursor = Cursors.WaitCursor;
                norlebex.Risiken.RiskGenerator.GenerateRisikenundversicherungen(doc);
                NavBase.Program.MainWindow.Cursor = Cursors.Default;
            }
        }
        private void CmdFileLoadSelective() {
            // Works only on an XML-based current document; otherwise the command does nothing.
            var doc = NavBase.Program.CurrentDocumentInformation.Document as Evdavik.Documents.XMLBasedDocument;
            if(doc != null) {
                var central = Central.Instance;
                var pg = central.Get(NavBase.Program.ProgramKey);
                var streamer = new IO.DocumentStreamer();
                var dh = new StratNav.IO.DocumentHandler(NavBase.Program.DefaultFilename, NavBase.Program.DefaultExtension, streamer, pg,
                        NavBase.Program.CurrentDocumentInformation, NavBase.Program.AppName);
                // A fresh CurrentDocument with its own DocumentHandler lets CmdFileOpen load a
                // file into ncurrent without replacing the open document.
                var ncurrent = new Evdavik.BasicApp.CurrentDocument();
                var ndh = new StratNav.IO.DocumentHandler(NavBase.Program.DefaultFilename, NavBase.Program.DefaultExtension, streamer, pg, ncurrent, NavBase.Program.AppName);
                ndh.CmdFileOpen();
                // When no file was opened, ncurrent.Document stays null and the command ends.
                if(ncurrent.Document != null) {
                    var ndoc = (Evdavik.Documents.IDocumentFragment)ncurrent.Document;
                    var fm = new Evdavik.Aggr.FormLoadSelective();
                    if(fm.ShowDialog() == DialogResult.OK) {
                        var opt = fm.Options;
                        // Each selected merge item copies its part from the opened document ndoc
                        // into the current document doc, using the options chosen in the dialog.
                        foreach(Evdavik.Documents.IDocumentMerge sm in fm.MergeItems) {
                            sm.MergeFrom(opt, doc, ndoc);
                        }
                    }
                }
            }
        }
        private void CmdFileSaveSelective() {
            var doc = Evdavik.Services._DocumentsExtension.CurrentDocumentInformation(Central.Instance).Document as Evdavik.Documents.XMLBasedDocument;
            if(doc != null) {
                var fm = new Evdavik.Aggr.FormSaveSelective();
                if(fm.ShowDialog() == DialogResult.OK) {
                    // Excluded chunk names are matched case-insensitively.
                    var excl = new HashSet<string>(fm.ExcludedItems, StringComparer.OrdinalIgnoreCase);
                    // The XML is backed up before saving. The finally block resets DisableSaving
                    // on every chunk and restores the XML, so the open document is left as it was
                    // even if Save As throws.
                    doc.BackupXmlDocument();
                    try {
                        foreach(var chunk in doc.Chunks) {
                            // A chunk is skipped by the save exactly when its name is in the
                            // excluded set.
                            chunk.DisableSaving = excl.Contains(chunk.Name);
                        }
                        Central.Instance.Get<Evdavik.BasicApp.DocumentHandler>(NavBase.Program.DocumentHandlerKey).CmdFileSaveAs();
                    } finally {
                        foreach(var chunk in doc.Chunks) {
                            chunk.DisableSaving = false;
                        }
                        doc.RestoreXmlDocument();
                    }

                }
            }
        }

        /// <summary>
        /// Speichert das aktuelle Dokument unter dem jetztigen Dateinamen + dem aktuellen Tagesdatum
        /// </summary>
        private void CmdFileSaveWithDate() {
            Evdavik.BasicApp.DocumentHandler dh = Central.Instance.Get<Evdavik.BasicApp.DocumentHandler>(NavBase.Program.DocumentHandlerKey);
            Evdavik.BasicApp.CurrentDocument cur = NavBase.Program.CurrentDocumentInformation;
            FileInfo fi = cur.CurrentFileInfo;

            // With no file yet, the name becomes the handler's default filename plus the current
            // date in dd.MM.yyyy plus the default extension, and Save As is used.
            if(fi == null) {
                string dname = dh.DefaultFilename;
                cur.CurrentFileInfo = new FileInfo(dname + DateTime.Now.ToString("dd.MM.yyyy") + dh.DefaultExtension);
                dh.CmdFileSaveAs();
            } else {
                string origname = fi.Name.Substring(0, fi.Name.Length - fi.Extension.Length);
                bool hasdate = false;

                // Only names longer than ten characters are checked, so a name consisting of just
                // a date is not recognised and gets a second date appended.
                if(origname.Length > 10) {
                    origname = origname.Substring(origname.Length - 10);
                    // The last ten characters count as a date when positions 2 and 5 are dots and
                    // the other eight are digits, which matches the dd.MM.yyyy pattern.
                    if(origname[2] == '.' && origname[5] == '.') {
                        hasdate = true;
                        for(int i = 0; i <= 9; i++)
                            if(i != 2 && i != 5) {
                                hasdate &= char.IsDigit(origname[i]);
                            }
                    }
                }
                // For Plan.xml, the name Plan is too short to hold a date, so the new path is Plan
                // plus today's date plus .xml in the same folder. For Plan followed by a
                // ten-character date, that date is cut off first and then replaced.
                string newname = fi.FullName.Substring(0, fi.FullName.Length - fi.Extension.Length);
                if(hasdate) {
                    newname = newname.Substring(0, newname.Length - 10);
                }
                newname += DateTime.Now.ToString("dd.MM.yyyy");
                newname += fi.Extension;
                cur.CurrentFileInfo = new FileInfo(newname);
                // CurrentFileInfo already points to the dated name, so the plain save writes
                // there.
                dh.CmdFileSave();
            }
        }

        private void CmdHelpAbout() {
            Evdavik.BasicApp.FormAbout fa = new Evdavik.BasicApp.FormAbout(RIKOProgram.MainLogo(), RIKOProgram.SplashBackground,
                RIKOProgram.SplashTextColor, RIKOProgram.SplashFontName, RIKOProgram.SplashLogoCentered);
            // The Impressum handler is attached before the modal dialog opens.
            fa.ImpressumClick += OnImpressum;
            fa.ShowDialog(NavBase.Program.MainWindow);
        }

        private void CmdIstImportExcel() {
            // Imports Excel data into the annual accounts of the wrapped current document.
            new teldarel.uprofil.data.Import.ImportExcelService().ImportExcel(rdoc.Jahresabschluesse);
        }
        private void CmdPlanImportExcel() {
            // Imports Excel data into the plans of the wrapped current document.
            new teldarel.uprofil.data.Import.ImportExcelService().ImportExcel(rdoc.planungen);
        }
        /// <summary>
        /// Builds the risk importer from the central document streamer and the current risk
        /// inventory, then runs it.
        /// </summary>
        public void CmdRisikoImport() {
            (new StratNav.Import.ImportRisiken(
                Central.Instance.Get<Evdavik.BasicApp.DocumentStreamer>(NavBase.Program.DocumentStreamerKey),
                rdoc.doc.Risikoinventar())).CmdRisikoImport();
        }
        public void CmdSaveAsHTML(object sender, EventArgs e) {
            // The report comes from the program's current node and is filled with data for that
            // node's document.
            var form = Evdavik.Central.Instance.Get(NavBase.Program.ProgramKey).CurrentNode;
            var arg = new Evdavik.Render.ParagraphCreationArguments(true, form.Document);
            var report = form.GetTreeReport(arg);
            report.SetDocument(form.Document);
            report.SetData();

            // Each report statement gets a layout pass on a graphics object of the main window
            // before the HTML creator reads the report; the graphics object is disposed
            // afterwards.
            using(var gr = NavBase.Program.MainWindow.CreateGraphics()) {
                var args = new Evdavik.Render.RenderLayoutArgs(gr, 600f, 2000f, 0f, false, false);
                foreach(var rl in report.Statements())
                    rl.render(args);
            }
            var htmlc = new Evdavik.Render.HTMLCreator(report);
            // Nothing is written or shown when NewFile returns false.
            if(htmlc.NewFile()) {
                htmlc.WriteFile();
                htmlc.ShowHTML();
            }
        }
        /// <summary>
        /// Opens an options dialog with a simulation loops page and a simulation memory page, both
        /// built for the current document.
        /// </summary>
        private void CmdSimBerater() {
            var fo = new Evdavik.BasicApp.FormOptions(Evdavik.Services._DocumentsExtension.CurrentDocumentInformation(Evdavik.Central.Instance).Document);
            fo.AddPage(new norlebex.Risiken.SimLoopsDefinition().CreatePage(fo, doc));
            fo.AddPage(new Evdavik.Aggr.SimMemoryDefinition().CreatePage(fo, doc));
            fo.ShowDialog();
        }

        /// <summary>Simulates the current document as the remote "simulate" does; the progress form closes when the run has ended.</summary>
        private void CmdSimulate() {
            new Evdavik.Aggr.SimulationForm(NavBase.Program.MainWindow, null, null, new Evdavik.Aggr.DefaultObserver()).StartIt(Evdavik.Aggr.SimulationForm.sim, doc);
        }

        private void CmdTestDocument() {
            // The types to ignore are read from the central store under the
            // "TypesToIgnoreOnCurrencyAnalysis" key and handed to the test dialog.
            var ttest = new CentralKey<Type[]>("TypesToIgnoreOnCurrencyAnalysis");
            var tform = new teldarel.uprofil.data.TestDocument(Central.Instance.Get<Type[]>(ttest));
            tform.ShowDialog();
        }

        private void CmdTestNodes() {
            var tform = new teldarel.uprofil.data.TestForm();
            // The main window is cast to MainWindow so that its tree view can be handed to the
            // test form.
            tform.SetNodes(((MainWindow) NavBase.Program.MainWindow).TreeView1);
            tform.ShowDialog();
        }
        private void CmdTrendGrafik() {
            norlebex.TrendCharts.FormGraphSelection.doselect(doc);
        }
        /// <summary>
        /// Dereferences a null reference to raise a real NullReferenceException, which then goes
        /// through the central error handler like any other reported error.
        /// </summary>
        private void FireError_Click(object sender, EventArgs e) {
            try {
                Object o = null;
                o.ToString();
            } catch(Exception ex) {
                Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(ex);
            }
        }


        /// <summary>
        /// Acts only when Impressum is set: it opens context help for that value and closes the
        /// about dialog. With an empty value the dialog stays open.
        /// </summary>
        private void OnImpressum(Form sender) {
            if(!string.IsNullOrEmpty(Impressum)) {
                Evdavik.Central.Instance.Get(NavBase.Program.ProgramKey).Help.ContextHelp(Impressum);
                sender.Close();
            }
        }

        /// <summary>
        /// Turns a point into a spreadsheet-style cell name with zero-based columns. For example,
        /// X=0 gives "A", X=25 gives "Z", X=26 gives "AA" (26/26+64 and 26%26+65) and X=27 gives
        /// "AB". Y is appended as a number, so the point (27, 5) yields "AB5".
        /// </summary>
        protected string PointToStr(Point pt) {
            StringBuilder sb = new StringBuilder();
            if(pt.X <= 25) {
                sb.Append(Convert.ToChar((byte) (pt.X) + 65));
                sb.Append(pt.Y);
            } else {
                // The checked casts throw OverflowException once X/26+64 exceeds 255; the letters
                // run from A to Z only up to X=701, which gives "ZZ".
                sb.Append(Convert.ToChar(checked((byte) (pt.X / 26 + 65 - 1))));
                sb.Append(Convert.ToChar(checked((byte) (pt.X % 26 + 65))));
                sb.Append(pt.Y);
            }
            return sb.ToString();
        }
        private void Proxy_Click(object sender, EventArgs e) {
            using(Evdavik.Diagnostic.ProxyForm form = new Evdavik.Diagnostic.ProxyForm()) {
                // Edits the proxy settings stored under "Proxy"; the form is disposed when the
                // using block ends.
                form.Settings = Evdavik.Services._CentralServices.Settings(Evdavik.Central.Instance).Get<Evdavik.Diagnostic.ProxySettings>("Proxy");

                form.ShowDialog();
            }
        }
        private void ReportError_Click(object sender, EventArgs e) {
            // Error reports require an update code; without one, the user gets the
            // "MsgBox.NoUpdateCode" prompt.
            if(!string.IsNullOrEmpty(NavBase.Program.Updatecode)) {
                Evdavik.Diagnostic.ErrorMessage em = Evdavik.Diagnostic.Remoting.CreateMessage();
                // The message created by Remoting gets "UserComment" as its text and is then
                // edited in the typed error form.
                em.message = "UserComment";
                using(Evdavik.Diagnostic.TypedErrorForm eform = new Evdavik.Diagnostic.TypedErrorForm()) {
                    eform.Err = em;
                    eform.ShowDialog();
                }
            } else {
                Evdavik.Services._CentralServices.LocaleConsole(Evdavik.Central.Instance).Prompt("MsgBox.NoUpdateCode", Evdavik.ConsoleCategory.Information);
            }
        }
    }
}
