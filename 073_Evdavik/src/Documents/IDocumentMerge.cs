/*
 * Merges a source document fragment into a target by overwriting or add-replacing, as MergeOptions
 * selects; each merger is also an IMergeItem.
 */
namespace Evdavik.Documents
{
    public enum MergeOptions
    {
        DefaultOverwrite = 0,
        AddReplace = 1,
        // the names the merge items use
        Replace = DefaultOverwrite,
        AddInto = AddReplace
    }

    public interface IDocumentMerge : IMergeItem
    {
        void MergeFrom(MergeOptions options, IDocumentFragment target, IDocumentFragment source);
    }
}
