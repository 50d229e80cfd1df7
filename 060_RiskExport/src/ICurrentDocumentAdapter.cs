/*
 * Declares one boolean query, IsStillDirty, for the document an implementation wraps.
 */
namespace RiskExport
{
    public interface ICurrentDocumentAdapter
    {
        bool IsStillDirty();
    }
}
