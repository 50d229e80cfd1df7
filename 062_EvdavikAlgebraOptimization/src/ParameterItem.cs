/*
 * Represents a parameter as a dependency node that depends on nothing and is always
 * steady-constant. Its name carries the "_param_" prefix, which is the key other items use to find
 * it, and it may not be replaced with data.
 */
using System;
using System.Collections.Generic;
using Evdavik.Properties;
using Evdavik.Algebra.Variables;

namespace Evdavik.Algebra.Optimization
{
    public class ParameterItem : FormulaItem
    {
        public ParameterItem(string name)
        {
            this.name = "_param_" + name;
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
            return VolatileState.steadyconstant;
        }

        public override int IdentifyCall(List<ExOperator> operations, int start, out int length)
        {
            length = 2;
            // Pairs are inspected, so the loop stops one before the end; a match is a constant
            // operator followed by a parameter operator, where the constant's string form prefixed
            // with "_param_" equals the name, ignoring case.
            for (int i = start; i < operations.Count - 1; i++)
            {
                if (operations[i] is ConstExOperator && operations[i + 1] is ParamExOperator && String.Equals("_param_" + operations[i], name, StringComparison.CurrentCultureIgnoreCase))
                    return i;
            }
            return -1;
        }
    }
}
