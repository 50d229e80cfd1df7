/*
 * The constructors pass the targets, cast to plain value targets, on to the base list and also
 * keep them as range targets for ranged pushes.
 */
using System.Linq;

namespace Evdavik.DropZone
{
    public partial class TargetRangeList<T>
    {
        /// <summary>All targets take ranged pushes, so they are kept twice: as targets and as range targets.</summary>
        public TargetRangeList(IValueRangeTarget<T>[] targets) : base(targets.Cast<IValueTarget<T>>().ToArray())
        {
            m_rtargets = targets;
        }
    }
}

namespace Evdavik.DropZone.Shared
{
    public partial class TargetRangeList<T>
    {
        public TargetRangeList(IValueRangeTarget<T>[] targets) : base(targets.Cast<IValueTarget<T>>().ToArray())
        {
            m_rtargets = targets;
        }
    }

    public partial class TargetRangeList2<T>
    {
        public TargetRangeList2(IValueRangeTarget<T>[] targets) : base(targets.Cast<IValueTarget<T>>().ToArray())
        {
            // Only the first two targets are kept; an array with fewer than two elements throws
            // IndexOutOfRangeException here.
            r1 = targets[0];
            r2 = targets[1];
        }
    }
}
