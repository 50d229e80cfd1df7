// Pieces the holding files use: the abort effect per alternative
// (HoldingAbortComponent) and the ordering helper of RFComponent.
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.DropZone;
using Evdavik.Sim;

namespace norlebex.Holding
{
    /// <summary>
    /// Makes the abort condition abort the run of the alternative the effect is added to: its first
    /// non-aborting target becomes a fully buffered aborting one (as Evdavik.Aggr.AbortComponent).
    /// </summary>
    public class EffectAbort : Effect
    {
        readonly string m_condition;
        public EffectAbort(string condition) { m_condition = condition; Name = "Abort " + condition; }

        public override IAction CreateStagedAction(ActionCreateParam param) => null;

        public override void Initialize(Initializer ini)
        {
            if (ini.action != IniAction.Conditions || ini.conditions == null) return;
            var targets = ini.conditions.TargetsFor(m_condition);
            if (targets == null) return;
            for (int i = 0; i < targets.Count; i++)
                if (targets[i] is ConditionItemFalseAborted && !(targets[i] is ConditionItemFullBuffered))
                {
                    targets[i] = new ConditionItemFullBufferedTrueAborted(new ResultName(m_condition, ini.period, ini.alt), ini.Loops);
                    return;
                }
        }
    }

    public static class HoldingEnumerableExtension
    {
        /// <summary>The items of <paramref name="items"/> in the order of <paramref name="order"/> (matched by key); items without a match follow in their own order.</summary>
        public static IEnumerable<T> OrderByOtherArray<T, O, K>(this IEnumerable<T> items, IEnumerable<O> order, Func<T, K> itemKey, Func<O, K> orderKey, IEqualityComparer<K> comparer)
        {
            var keys = order.Select(orderKey).ToList();
            return items.Select((x, i) => new { x, i, pos = keys.FindIndex(k => comparer.Equals(k, itemKey(x))) })
                .OrderBy(a => a.pos < 0 ? int.MaxValue : a.pos).ThenBy(a => a.i).Select(a => a.x);
        }
    }
}

namespace Evdavik.Aggr
{
    /// <summary>Context keys of multi-document simulations: the document of alternative i is stored under Document + i (HoldingFrame: "doc0".."docN").</summary>
    public static class SimMaster
    {
        public const string Document = "doc";
    }
}
