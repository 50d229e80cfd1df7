/*
 * Identifies a result by name, period, alternative and a MonthlyTimeSpan periodicity.
 */
using Evdavik.Framework.Snapshot;

namespace Evdavik.DropZone
{
    public interface IResultName
    {
        string Name { get; }
        int Period { get; }
        int Alternative { get; }
        MonthlyTimeSpan Periodicty { get; }
    }
}
