using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Algebra.Variables;
using System.Diagnostics.CodeAnalysis;

namespace Evdavik.Algebra.Optimization
{
    /// <summary>
    /// Stands for the prior-period value of an item; it is mercurial unless marked always constant,
    /// in which case FirstValue can be inlined.
    /// </summary>
    public class PredecessorItem : FormulaItem
    {
        [SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays", Justification = "<Pending>")]
        public object FirstValue;
        public bool bAlwaysConstant = false;
        public readonly PropertyAnalysis2 reference;
        public PredecessorItem(string name, PropertyValueTemplate reference, PropertyAnalysis2 reference2)
        {
            this.name = name;
            this.reference = reference2;
            this.templ = reference;
        }
        public override bool AllowReplaceWithData
        {
            get { return false; }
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
        public override VolatileState Volatile(PropertyAnalysis2 pa)
        {
            return bAlwaysConstant ? VolatileState.steadyconstant : VolatileState.mercurial;
        }
        /// <summary>
        /// Inlines FirstValue into every executable that reads this node and detaches it from the
        /// source; other dependents keep the link.
        /// </summary>
        public void ReplaceWithConst(PropertyAnalysis2 source)
        {
            // Iterates over a copy, since detaching can change the list being enumerated.
            foreach (PropertyAnalysis2 pa in BaseFor.ToList())
            {
                if (pa.Item is ExecutableItem)
                {
                    ((ExecutableItem)pa.Item).InlineConst(this, FirstValue);
                    source.RemoveBaseForMe(pa);
                }
            }
        }
    }
}
