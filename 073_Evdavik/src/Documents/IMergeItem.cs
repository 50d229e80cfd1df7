/*
 * Identifies a merge item by its ID, its parent's ID and a label.
 */
namespace Evdavik.Documents
{
    public interface IMergeItem
    {
        string MergeID { get; }

        string ParentID {get;}
        string Label {get;}
    }
}
