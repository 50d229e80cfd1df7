/*
 * Carries a result name, its AbortedValue and any custom value targets.
 */
using System.Collections.Generic;

namespace Evdavik.DropZone
{
    public interface IResultField<T>
    {
        IResultName ResultName { get; }

        T AbortedValue { get; }
        IEnumerable<IValueTarget<T>> CustomTargets { get; }
    }
}
