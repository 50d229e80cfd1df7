using Evdavik.Documents;

namespace Evdavik.BaseData
{
    /// <summary>
    /// Globale Documentenhalter, Programme sollten ihre Dokumentenhalter hier anmelden
    /// wobei alle Besonderheiten des laufenden Systems eingebracht sein sollten,
    /// d.h. zusätzliche Dateiformate, zusätzliche Dateisuffixe, Vorbelegungen etc.
    /// </summary>
    public static class Documents
    {
        static DocumentCollection m_LoadedDocuments;

        /// <summary>
        /// Created lazily on first access without locking, so concurrent first calls may create
        /// separate instances.
        /// </summary>
        public static DocumentCollection LoadedDocuments
        {
            get { return m_LoadedDocuments??(m_LoadedDocuments=Gouvernour.LoadedDocuments); }
        }

        static DocTemplate m_Template;
        /// <summary>
        /// The template is created once and shared by every caller, including
        /// BaseDocumentInfo.members.
        /// </summary>
        public static DocTemplate Template { get { return m_Template ?? (m_Template = Gouvernour.Template); } }
    }
}
