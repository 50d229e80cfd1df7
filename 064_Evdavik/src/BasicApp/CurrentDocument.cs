/*
 * Holds the state of the open document: the document object, its file, its file type and the
 * read-only and unsaved flags. It exposes all of these read-only through IDocumentInformation.
 * Changing the file or the unsaved flag raises DocumentInfoChanged, and replacing the document
 * object raises DocumentChanged. The file type and the read-only flag change without any event.
 */
using System;
using System.Xml.Serialization;
using Evdavik.AppComposition;
using Evdavik.Documents;

namespace Evdavik.BasicApp
{
    public class CurrentDocument : IDocumentInformation
    {
        private IFileType m_CurrentFileType;
        System.IO.FileInfo m_CurrentFileInfo;

        private bool m_readonly;
        private bool m_modified;
        private object m_doc;

        public event DocumentChangedHandler DocumentChanged;

        public event DocumentInfoChangedHandler DocumentInfoChanged;

        public System.IO.FileInfo CurrentFileInfo
        {
            get { return m_CurrentFileInfo; }
            set
            {
                // A non-null value raises DocumentInfoChanged only when Equals reports that it
                // differs from the stored file.
                if (value != null)
                {
                    if (!value.Equals(m_CurrentFileInfo))
                    {
                        m_CurrentFileInfo = value;
                        OnDocumentInfoChanged();
                    }
                }
                else
                {
                    // Clearing to null when the file is already null does nothing, so repeated
                    // resets raise no event.
                    if (m_CurrentFileInfo == null)
                        return;
                    m_CurrentFileInfo = value;
                    OnDocumentInfoChanged();
                }
            }
        }

        public IFileType CurrentFileType
        {
            get { return m_CurrentFileType; }
            set { m_CurrentFileType = value; }
        }

        public virtual object Document
        {
            get { return m_doc; }
            set
            {
                // This is a reference comparison, so assigning the same instance again raises
                // nothing.
                if (m_doc != value)
                {
                    m_doc = value;
                    if (DocumentChanged != null)
                        DocumentChanged(this);
                }
            }
        }

        /// <summary>
        /// Throws InvalidCastException if the stored object does not implement IDocument.
        /// </summary>
        IDocument IDocumentInformation.Document => (IDocument)Document;

        public bool IsReadonly { get { return m_readonly; } set { m_readonly = value; } }

        /// <summary>
        /// Raises DocumentInfoChanged only on a real change, for example false to true, and not
        /// when set to its current value.
        /// </summary>
        public bool IsUnsaved { get { return m_modified; } set { if (value != m_modified) { m_modified = value; OnDocumentInfoChanged(); } } }

        [XmlIgnore]
        System.IO.FileInfo IDocumentInformation.FileInfo => m_CurrentFileInfo;

        [XmlIgnore]
        IFileType IDocumentInformation.FileType => m_CurrentFileType;

        [XmlIgnore]
        bool IDocumentInformation.IsUnsaved => m_modified;

        [XmlIgnore]
        bool IDocumentInformation.IsReadonly => m_readonly;


        public void OnDocumentInfoChanged()
        {
            if (DocumentInfoChanged != null)
                DocumentInfoChanged(this);
        }
    }
}
