/*
 * Placeholder node for names that cannot be resolved. It has no inputs and is always mercurial, so
 * an item whose state is folded from its dependencies becomes mercurial as well. IdentifyCall
 * always throws, so callers must not search for its calls.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Algebra.Optimization
{
    public class UnknownItem : FormulaItem
    {
        public UnknownItem(string name)
        {
            this.name = name;
        }
        public override VolatileState Volatile(PropertyAnalysis2 pa)
        {
            return VolatileState.mercurial;
        }
        private List<PropertyAnalysis2> m_BaseFor = new List<PropertyAnalysis2>();
        public override IList<PropertyAnalysis2> BaseFor
        {
            get { return m_BaseFor; }
        }
        public override IList<PropertyAnalysis2> DependsFrom
        {
            get { return EmptyList; }
        }
        public override int IdentifyCall(List<ExOperator> operations, int start, out int length)
        {
            throw new InvalidOperationException();
        }
    }
}
