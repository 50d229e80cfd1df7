// The rest of DocumentHandler: the members the C# half calls.
using System;
using System.IO;
using System.Windows.Forms;


namespace Evdavik.BasicApp
{
    public partial class DocumentHandler
    {
        public DocumentHandler(string DefaultFilename, string DefaultExtension, IDocumentStreamer DocumentStreamer, CurrentDocument current, IMainWindow mw, string appname)
        {
            // Both names are required; an empty string is rejected just like null.
            if (string.IsNullOrEmpty(DefaultFilename)) throw new ArgumentException("DefaultFilename is null");
            if (string.IsNullOrEmpty(DefaultExtension)) throw new ArgumentException("DefaultExtension is null");
            m_DefaultFilename = DefaultFilename;
            m_MainWindow = mw;
            m_CurrentDocument = current;
            // Normalises "xyz" to ".xyz"; an extension that already starts with a dot is kept as
            // is.
            if (!DefaultExtension.StartsWith(".")) DefaultExtension = "." + DefaultExtension;
            m_DefaultExtension = DefaultExtension;
            m_DocumentStreamer = DocumentStreamer;
            // Registers the default file type, named from the application name plus the translated
            // "Files".
            AddFileType(new PlainFileType(appname + " " + Central.Instance.Get<ILocalizeString>(Sole.Translator)["Files"], DefaultExtension, false));
            m_CurrentDocument.DocumentInfoChanged += OnDocumentInfoChanged;
        }

        /// <summary>
        /// Loaded once on first access, so the FileAutoSave handler is subscribed only once.
        /// </summary>
        public virtual FileHandlingOptions FileHandling
        {
            get
            {
                if (m_filehandling == null)
                {
                    m_filehandling = Central.Instance.Get<ISettings>(Sole.Settings).Get<FileHandlingOptions>(FileHandlingOptions.DefaultSettingsName) ?? new FileHandlingOptions();
                    m_filehandling.FileAutoSave += OnFileAutoSave;
                }
                return m_filehandling;
            }
        }

        /// <summary>
        /// Loaded lazily from settings on first access, or created empty if none is stored.
        /// </summary>
        public virtual RecentFileList recentfiles =>
            m_recentfiles ?? (m_recentfiles = Central.Instance.Get<ISettings>(Sole.Settings).Get<RecentFileList>(RecentFileList.DefaultSettingsName) ?? new RecentFileList());

        public void CmdFileNew()
        {
            try
            {
                // CanDiscard may save or refuse. Only after it agrees is the held file stream
                // closed and cleared, before the new document is created.
                if (CanDiscard())
                {
                    m_stream?.Close(true);
                    m_stream = null;
                    m_MainWindow.BeginWaitCursor();
                    DoFileNew();
                    m_MainWindow.EndWaitCursor();
                }
            }
            catch (Exception ex)
            {
                Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
            }
        }

        public void CmdFileOpen()
        {
            try
            {
                if (CanDiscard())
                {
                    var ofd = new OpenFileDialog();
                    // FilterIndex counts from 1, so 1 is subtracted to index FileTypes(true).
                    if (FileOpenDialog(ofd))
                        DoFileOpen(ofd.FileName, ofd.ReadOnlyChecked, FileTypes(true)[ofd.FilterIndex - 1]);
                }
            }
            catch (Exception ex)
            {
                Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
            }
        }

        /// <summary>A document without file, or with a read-only one, goes through save-as.</summary>
        public bool CmdFileSave()
        {
            // The saving flag blocks re-entry while a save is running, and a re-entered call
            // returns false.
            if (saving) return false;
            saving = true;
            bool result = false;
            try
            {
                var fi = m_CurrentDocument.CurrentFileInfo;
                // An untitled document, or an existing read-only file, goes through save-as with
                // no suggested name. A FileInfo whose file no longer exists is saved under that
                // name.
                if (fi == null || (fi.Exists && fi.IsReadOnly))
                    result = DoFileSaveAs(null, m_CurrentDocument.CurrentFileType);
                else
                    result = DoFileSave(fi.FullName, m_CurrentDocument.CurrentFileType);
            }
            catch (Exception ex)
            {
                Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
            }
            finally
            {
                // The flag is reset even after an error; errors are reported and the method
                // returns false.
                saving = false;
            }
            return result;
        }

        public void CmdFileSaveAs()
        {
            if (saving) return;
            saving = true;
            try
            {
                // The current full path is offered as the proposal, or null for an untitled
                // document.
                DoFileSaveAs(m_CurrentDocument.CurrentFileInfo?.FullName, m_CurrentDocument.CurrentFileType);
            }
            catch (Exception ex)
            {
                Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
            }
            finally
            {
                saving = false;
            }
        }

        /// <summary>An empty name gives a new document; a failed read too, after the error is shown.</summary>
        public void DoFileOpen(string filename, bool OpenReadOnly, FileType filetype)
        {
            if (string.IsNullOrEmpty(filename))
            {
                DoFileNew();
                return;
            }
            // The paths are compared case-insensitively using the current culture. Reopening the
            // file that is already open only shows the "FileAlreadyOpen" prompt.
            if (m_CurrentDocument.CurrentFileInfo != null && string.Equals(m_CurrentDocument.CurrentFileInfo.FullName, filename, StringComparison.CurrentCultureIgnoreCase))
            {
                Central.Instance.Get<IConsole>(Sole.LocaleConsole).Prompt("FileAlreadyOpen", ConsoleCategory.Issue);
                return;
            }
            IBaseStream str = null;
            try
            {
                m_MainWindow.BeginWaitCursor();
                // A null or generic file type is resolved from the file name.
                if (filetype == null || filetype is GenericFileType) filetype = FindFileType(filename);
                str = filetype.CreateStream(filename, OpenReadOnly, FileMode.Open);
                // If the file was wanted writable but the stream cannot write, the user is asked.
                // Answering No closes the stream and keeps the current document, and the finally
                // block still restores the cursor.
                if (!OpenReadOnly && !str.CanWrite() &&
                    Central.Instance.Get<IConsole>(Sole.Console).Question(string.Format(Central.Instance.Get<ILocalizeString>(Sole.Translator)["FileOpenReadonly"], filename), ConsoleResult.YesNo, ConsoleCategory.Question) == ConsoleResult.No)
                {
                    str.Close(true);
                    return;
                }
                // The current document is replaced only after the read succeeds.
                m_CurrentDocument.Document = m_DocumentStreamer.DoFileRead(str.Open(false), str);
                if (!lockfile) str.Close(true);
                else
                {
                    // With lockfile on, the previously held stream is closed and the new one is
                    // kept in m_stream.
                    BaseStream?.Close(true);
                    m_stream = str;
                    m_stream.Close(false);
                }
                OnSuccessfullLoad(new FileInfo(filename), filetype);
            }
            catch (Exception ex)
            {
                m_MainWindow.EndWaitCursor();
                m_MainWindow.HideSplash();
                // An IOException is wrapped as LocalUserUIException; any other failure is wrapped
                // in an IOException whose message names the file. A new document then replaces the
                // failed one, and str is closed unless it is already the held m_stream.
                Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex is IOException ? new Evdavik.Basics.LocalUserUIException(ex) : new IOException(string.Format("Lesefehler in Datei {0}", filename), ex));
                DoFileNew();
                if (str != null && m_stream != str) str.Close(true);
            }
            finally
            {
                m_MainWindow.EndWaitCursor();
            }
        }

        public virtual bool DoFileSave(string filename, FileType filetype)
        {
            // When PrepareSaveDocument refuses, the user is asked whether to discard changes. Yes
            // returns true as if saved; No or Cancel returns false.
            if (!PrepareSaveDocument())
                return MessageBox.Show(Central.Instance.Get<ILocalizeString>(Sole.Translator)["DiscardChanges"], Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) == DialogResult.Yes;
            bool success = false;
            IBaseStream mys = null;
            try
            {
                m_MainWindow.BeginWaitCursor();
                if (filetype == null || filetype is GenericFileType) filetype = FindFileType(filename);
                Stream str;
                if (lockfile)
                {
                    // A new locked stream is created only when none is held or the name differs.
                    // The old one is closed only after the new one proves writable, so a failed
                    // create keeps the old stream.
                    if (m_stream == null || filename != m_stream.FileName)
                    {
                        var myst = filetype.CreateStream(filename, false, FileMode.Create);
                        if (!myst.CanWrite())
                        {
                            Central.Instance.Get<IConsole>(Sole.LocaleConsole).Prompt("FileSaveFailed", ConsoleCategory.Failed);
                            return false;
                        }
                        m_stream?.Close(true);
                        m_stream = myst;
                    }
                    // If CanSave is false, the save stops with false and no error report.
                    if (!m_stream.CanSave()) return false;
                    str = m_stream.Open(true);
                }
                else
                    str = (mys = filetype.CreateStream(filename, false, FileMode.Create)).Open(true);
                m_DocumentStreamer.DoFileWrite(m_CurrentDocument.Document, str, filename);
                OnSuccessfullSave(new FileInfo(filename), filetype);
                if (!lockfile)
                {
                    str.Close();
                    BaseStream?.Close(true);
                }
                else
                {
                    // The written data is flushed before CutLength and Close(false) are applied to
                    // the held stream.
                    str.Flush();
                    BaseStream.CutLength();
                    BaseStream.Close(false);
                }
                success = true;
            }
            catch (Exception ex)
            {
                m_MainWindow.EndWaitCursor();
                m_MainWindow.HideSplash();
                Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(new IOException(filename, ex));
                // Only a stream created for an unlocked save is closed here; a held m_stream stays
                // open.
                mys?.Close(true);
            }
            finally
            {
                m_MainWindow.EndWaitCursor();
            }
            return success;
        }

        /// <summary>Unsaved changes: asks to save (unless autosave handles it); Cancel keeps the document.</summary>
        public virtual bool CanDiscard()
        {
            // AlwaysDirty forces the check even when the document has no unsaved changes.
            if (m_CurrentDocument.IsUnsaved || AlwaysDirty)
            {
                ConsoleResult r;
                // The question is asked only when AutoSave is 0 or the document has no file.
                // Otherwise the answer counts as No and the document may be discarded without
                // saving. Yes returns CmdFileSave's result, so a failed save keeps the document.
                if (FileHandling.AutoSave == 0 || m_CurrentDocument.CurrentFileInfo == null)
                {
                    r = Central.Instance.Get<IConsole>(Sole.LocaleConsole).Question("SaveChanges", ConsoleResult.YesNoCancel, ConsoleCategory.Question);
                    if (r == ConsoleResult.Cancel) return false;
                }
                else r = ConsoleResult.No;
                if (r == ConsoleResult.Yes) return CmdFileSave();
            }
            return true;
        }
    }
}
