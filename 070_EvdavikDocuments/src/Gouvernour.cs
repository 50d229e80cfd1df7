/*
 * Process-wide holders for the loaded document collection and the document template, each created
 * on first access.
 */
namespace Evdavik.Documents
{
	public static class Gouvernour
	{

		static DocumentCollection m_LoadedDocuments;
		public static DocumentCollection LoadedDocuments { get { return m_LoadedDocuments ?? (m_LoadedDocuments = new DocumentCollection()); } }

		private static DocTemplate m_Template;
		/// <summary>
		/// DocInfo reads this template to rebuild its member list, so registered extensions show up
		/// in saved headers.
		/// </summary>
		public static DocTemplate Template { get { return m_Template ?? (m_Template = new DocTemplate()); } }
	}
}
