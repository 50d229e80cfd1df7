/*
 * Treats an aborted loop as a true result by raising the true count, and overrides only the abort
 * handling inherited from its base condition.
 */
using System.Diagnostics;

namespace Evdavik.DropZone
{
    [DebuggerDisplay("Condition (unconditional, true if aborted) {ResultName}")]
    public class ConditionItemTrueAborted : ConditionItemFalseAborted
    {
        public ConditionItemTrueAborted(IResultName name, int loops) : base(name, loops)
        {
        }

        public override void PushAborted()
        {
            m_trueCount++;
        }

    }
}
