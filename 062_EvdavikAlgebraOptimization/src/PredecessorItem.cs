/*
 * Represents the previous-period value of another item as a dependency node with no inputs of its
 * own. It is mercurial unless bAlwaysConstant is set, and IdentifyCall finds its reads in operator
 * lists. ReplaceWithConst inlines FirstValue into every executable dependent and drops those
 * links, so those formulas no longer refer to this node.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Algebra.Variables;
using System.Diagnostics.CodeAnalysis;

namespace Evdavik.Algebra.Optimization
{
    public class PredecessorItem : FormulaItem
    {
        /// <summary>
        /// FirstValue is the value that ReplaceWithConst inlines.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays", Justification = "<Pending>")]
        public object FirstValue;
        /// <summary>
        /// When set, Volatile reports steady-constant instead of mercurial.
        /// </summary>
        public bool bAlwaysConstant = false;
        /// <summary>
        /// Analysis node of the item whose previous value this node represents.
        /// </summary>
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
        /// Finds the read of the previous-period value of the referenced item: "x[-1]" (constant
        /// index and indexed read) or "Prev(x)" (variable and Prev call); both span 2 operators.
        /// </summary>
        public override int IdentifyCall(List<ExOperator> operations, int start, out int length)
        {
            length = 2;
            // Without a template, the referenced name comes from dropping the prefix: "_pred_x"
            // gives "x".
            string refname = templ?.Name ?? name.Substring("_pred_".Length);
            for (int i = start; i < operations.Count - 1; i++)
            {
                // A zero index reads the current value, so it does not count as a predecessor
                // access.
                if (operations[i] is ConstExOperator index && operations[i + 1] is IndexedVariableExOperator iv
                    && System.Convert.ToInt32(index.Constant) != 0
                    && string.Equals(iv.Variable.VariableName, refname, System.StringComparison.OrdinalIgnoreCase))
                    return i;
                if (operations[i] is VariableExOperator v && operations[i + 1] is PrevExOperator
                    && string.Equals(v.Variable.VariableName, refname, System.StringComparison.OrdinalIgnoreCase))
                    return i;
            }
            return -1;
        }
        public void ReplaceWithConst(PropertyAnalysis2 source)
        {
            // A snapshot is iterated because removing links changes BaseFor; dependents that are
            // not executable keep their link.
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
