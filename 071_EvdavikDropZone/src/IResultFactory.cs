/*
 * Creates Summary and Likeliness results for a result name; also offers Clear.
 */
using Evdavik.DropZone.Results;

namespace Evdavik.DropZone
{
    public interface IResultFactory
    {
        Summary CreateSummary(IResultName name);
        Likeliness CreateLikeliness(IResultName name);
        void Clear();
    }
}
