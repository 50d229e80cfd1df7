/*
 * Defines a named constant as a function whose type check emits the stored value, converted to the
 * requested type, as a constant operator.
 */
using System;
using System.Linq;
using System.Reflection;

namespace Evdavik.Algebra
{
    public class Constant : Function
    {
        public Constant(string n, Object constant) : base(n, 0, (MethodInfo)null, FunctionStyle.isconst)
        {
            m_value = constant;
        }

        public override bool OverloadCheck(Type requested, Parameters param, bool precompute, OpStack operations)
        {
            if (param.Count < MinOpCount || param.Count > MaxOpCount)
                throw new CalcException(CalcResult.cr_argument_count);

            // Convert.ChangeType throws when the value cannot be converted, so this method never
            // returns false.
            operations.Push(new ConstExOperator(Convert.ChangeType(m_value, requested)));
            return true;
        }

        public override string ToString()
        {
            return m_value.ToString();
        }


        private object m_value;
    }
}
