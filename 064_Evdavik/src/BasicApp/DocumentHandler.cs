/*
 * Drives the new, open and save flows around one CurrentDocument, which is the state all its
 * methods share. A new document comes from the document streamer. File dialogs are built from the
 * registered file types, with the generic type appended last, and the filter index the user picks
 * is mapped back to a file type by its position. After a successful load or save, the handler
 * records the file and type and clears the unsaved flag. OnDocumentInfoChanged adds a set file to
 * the recent list, and PrepareSave subscribers may veto a save.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Documents;
using Evdavik.Nodes;
using Microsoft.VisualBasic;
using System.Windows.Forms;

namespace Evdavik.BasicApp
{
    public partial class DocumentHandler
    {
        protected CurrentDocument m_CurrentDocument;
        private FileHandlingOptions m_filehandling;
        private List<FileType> m_FileTypes;

        public delegate void PrepareSaveEventHandler(DocumentHandler sender, CancelEventArgs e, CurrentDocument doc);
          
        public event PrepareSaveEventHandler PrepareSave;

        private string m_DefaultExtension;
        private string m_DefaultFilename;

        private IDocumentStreamer m_DocumentStreamer;

        private IMainWindow m_MainWindow;

        private RecentFileList m_recentfiles;

        bool saving;

        public bool AlwaysDirty { get; set; }

        /// <summary>
        /// False when FileHandling is null, because a null AutoSave does not compare greater than
        /// zero; otherwise true for any positive number of minutes.
        /// </summary>
        public virtual bool AutoSaveDocument => FileHandling?.AutoSave > 0;

        private IBaseStream m_stream;
        public IBaseStream BaseStream => m_stream;

        public string DefaultExtension => m_DefaultExtension;

        public string DefaultFilename => m_DefaultFilename;

        private GenericFileType m_generic;
        public GenericFileType GenericFileType
        {
            // Created on first use and then reused, so FileTypes always appends the same instance
            // and Array.IndexOf can find it.
            get { return m_generic ?? (m_generic = new GenericFileType()); }
        }

        public bool lockfile { get; set; }

        public virtual bool SaveOnExit => FileHandling == null ? false : FileHandling.SaveOnExit;

        /// <summary>
        /// Returns the count after adding, which is the new type's 1-based position; adding the
        /// same type twice adds it twice.
        /// </summary>
        public int AddFileType(FileType f)
        {
            if (m_FileTypes == null)
                m_FileTypes = new List<FileType>();
            m_FileTypes.Add(f);
            return m_FileTypes.Count;
        }

        /// <summary>
        /// The document is replaced first, which raises DocumentChanged. Clearing the file and the
        /// unsaved flag then each raise DocumentInfoChanged only if they actually change.
        /// </summary>
        protected void DoFileNew()
        {
            m_CurrentDocument.Document = m_DocumentStreamer.DoFileNew();
            m_CurrentDocument.CurrentFileInfo = null;
            m_CurrentDocument.IsUnsaved = false;
            m_CurrentDocument.IsReadonly = false;
        }

        private void DoFileNewFromTemplate(System.IO.FileInfo templateFileInfo, System.IO.FileInfo newFileInfo)
        {
            // With neither file given, this falls back to a blank document.
            if (templateFileInfo == null && newFileInfo == null)
            {
                DoFileNew();
                return;
            }

            // Opens the template, then points the file info at newFileInfo and clears both flags,
            // so the template content becomes a clean document under the new file's name.
            if (newFileInfo != null)
            {
                DoFileOpen(templateFileInfo.FullName, false, null);
                m_CurrentDocument.CurrentFileInfo = newFileInfo;
                m_CurrentDocument.IsUnsaved = false;
                m_CurrentDocument.IsReadonly = false;
            }
            else
            {
                DoFileOpen(templateFileInfo.FullName, false, null);
            }
        }

        public bool DoFileSaveAs(string filename, FileType filetype)
        {
            // The filter lists only writable types, so a read-only type cannot be chosen for
            // saving.
            var dlg = new SaveFileDialog { Filter = FileFilter(false), AddExtension = true };
            if (filetype == null)
                filetype = FindFileType(filename);
            // FilterIndex is 1-based: with FileTypes(false) = [A, C, Generic], finding C gives
            // position 1, so FilterIndex is 2.
            if (filetype != null)
                dlg.FilterIndex = Array.IndexOf(FileTypes(false), filetype) + 1;
            dlg.DefaultExt = DefaultExtension;
            if (FileHandling != null)
                dlg.InitialDirectory = FileHandling.DefaultPath;
            // The extension is stripped and AddExtension adds the one for the chosen filter; for
            // example, C:\docs\plan.old becomes C:\docs\plan.
            if (!string.IsNullOrEmpty(filename))
                dlg.FileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filename),
                    System.IO.Path.GetFileNameWithoutExtension(filename));
            else
                dlg.FileName = DefaultFilename;
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                // Maps the 1-based FilterIndex back into the same FileTypes(false) list the filter
                // was built from, so both must keep the same order.
                var ft = FileTypes(false)[dlg.FilterIndex - 1];
                // File info, type and unsaved flag change only when DoFileSave succeeds; a
                // cancelled dialog or a failed save returns false.
                if (DoFileSave(dlg.FileName, ft))
                {
                    OnSuccessfullSave(new System.IO.FileInfo(dlg.FileName), ft);
                    return true;
                }
            }

            return false;
        }

        public virtual string FileFilter(bool IncludeReadonly)
        {
            // Filter entries follow the FileTypes order, which the dialogs' FilterIndex arithmetic
            // relies on.
            return string.Join("|", FileTypes(IncludeReadonly).Select(x => x.FilterString));
        }

        public bool FileOpenDialog(OpenFileDialog ofd)
        {
            ofd.Filter = FileFilter(true);
            // Preselects the current type; the +1 turns the zero-based array position into the
            // dialog's 1-based index.
            if (m_CurrentDocument.CurrentFileType != null)
                ofd.FilterIndex = Array.IndexOf(FileTypes(true), m_CurrentDocument.CurrentFileType) + 1;

            ofd.FileName = "";
            if (FileHandling != null)
                ofd.InitialDirectory = FileHandling.DefaultPath;
            ofd.DefaultExt = DefaultExtension;
            ofd.CheckFileExists = true;
            ofd.CheckPathExists = true;
            ofd.ShowReadOnly = true;

            // Returns true only on OK; the chosen file and the read-only choice stay on ofd for
            // the caller to read.
            return ofd.ShowDialog() == DialogResult.OK;
        }

        /// <summary>
        /// The non-short-circuit | keeps every type when IncludeReadonly is true and only writable
        /// types otherwise; GenericFileType is always appended last.
        /// </summary>
        public virtual FileType[] FileTypes(bool IncludeReadonly)
        {
            // List Of FileTypes
            return m_FileTypes.Where(f => !f.IsReadOnly | IncludeReadonly).Append(GenericFileType).ToArray();
        }

        public FileType FindFileType(string filename)
        {
            FileType result = null;
            FileType defaultResult = null;

            // A null or empty filename falls back to DefaultExtension, so the lookup then returns
            // the default type.
            string ext = string.IsNullOrEmpty(filename) ? DefaultExtension : System.IO.Path.GetExtension(filename);

            // If several types share an extension, the last one registered wins for both matches.
            foreach (FileType fileType in m_FileTypes)
            {
                if (string.Equals(ext, fileType.Extension, StringComparison.CurrentCultureIgnoreCase))
                    result = fileType;
                if (string.Equals(DefaultExtension, fileType.Extension, StringComparison.CurrentCultureIgnoreCase))
                    defaultResult = fileType;
            }

            // Side effect: a document with no type yet gets the default type, even when a
            // different type is returned.
            if (m_CurrentDocument.CurrentFileType == null)
                m_CurrentDocument.CurrentFileType = defaultResult;
            // An unknown extension returns the default type, or null if no registered type has
            // DefaultExtension.
            return result ?? defaultResult;
        }

        protected void OnDocumentInfoChanged(IDocumentInformation sender)
        {
            // Both operands of & are evaluated; the file goes to the recent list only when a file
            // is set and a list exists.
            if (sender.FileInfo != null & recentfiles != null)
                recentfiles.AddFile(sender.FileInfo.FullName);
        }

        public virtual void OnExit()
        {
            if (m_stream != null)
            {
                // Set to null after closing, so a second OnExit does not close the stream again.
                m_stream.Close(true);
                m_stream = null;
            }
        }

        protected virtual void OnFileAutoSave()
        {
            // Saves only when there are unsaved changes, so an autosave on a clean document does
            // nothing.
            if (m_CurrentDocument.IsUnsaved)
                CmdFileSave();
        }

        public void OnMRUClick(string filename)
        {
            // Opens the recent file only after CanDiscard allows dropping the current document.
            if (CanDiscard())
            {
                DoFileOpen(filename, false, null);
            }
        }

        public virtual void OnSuccessfullLoad(System.IO.FileInfo filename, FileType FileType)
        {
            m_CurrentDocument.CurrentFileInfo = filename;
            m_CurrentDocument.CurrentFileType = FileType;
            m_CurrentDocument.IsUnsaved = false;
        }

        public virtual void OnSuccessfullSave(System.IO.FileInfo filename, FileType FileType)
        {
            // Same updates as after a load; clearing the unsaved flag raises DocumentInfoChanged
            // only if it was set.
            m_CurrentDocument.CurrentFileInfo = filename;
            m_CurrentDocument.CurrentFileType = FileType;
            m_CurrentDocument.IsUnsaved = false;
        }

        public virtual bool PrepareSaveDocument()
        {
            // With no subscribers nothing can veto, so the save goes ahead.
            if (PrepareSave == null)
                return true;

            var args = new CancelEventArgs { Cancel = false };
            // All subscribers share one args object, so the Cancel value left after the last
            // handler decides.
            PrepareSave(this, args, m_CurrentDocument);
            return !args.Cancel;
        }
    }
}
