// using norlebex.Aggr;
using Evdavik.BasicApp;
using Evdavik.Distribution;
using Evdavik.Documents;
// using EvdavikAdaptions;

namespace RiskExport
{
    /// <summary>
    /// Adapts a DocumentHandler to ICurrentDocumentAdapter.
    /// </summary>
    public class CurrentDocumentAdapter : ICurrentDocumentAdapter
    {
        private readonly DocumentHandler _documentHandler;

        public CurrentDocumentAdapter(DocumentHandler documentHandler)
        {
            _documentHandler = documentHandler;
        }

        /// <summary>
        /// Dirty means the handler refuses to discard the document, so the result is the negation
        /// of CanDiscard.
        /// </summary>
        public bool IsStillDirty() => !_documentHandler.CanDiscard();
    }
}
