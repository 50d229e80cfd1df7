/*
 * Calls a method when the formula supplied fewer arguments than it declares, taking the missing
 * trailing arguments from the Arity's default values.
 */
using System;

namespace Evdavik.Algebra
{
    public class FuncExOptionalParamOperator : FuncExOperator
    {
        protected readonly int m_DefaultValues;
        protected readonly object[] m_DefaultParameters;

        public FuncExOptionalParamOperator(Arity f, int paramcount)
            : base(f,paramcount)
        {
            m_DefaultParameters = f.DefaultParameters;
            // Count of trailing defaults. For example, with 4 declared and 2 supplied, defaults
            // fill positions 2 and 3.
            m_DefaultValues = f.DefaultParameters.Length - paramcount;
        }
        public override void Execute(OpStack operands)
        {
            object[] paraminput = operands.GetArgumentsEmpty(m_DefaultParameters.Length);
            Array.Copy(this.m_DefaultParameters, this.m_ParamCount, paraminput, this.m_ParamCount, this.m_DefaultValues);
            // Supplied arguments are popped in reverse into the front positions.
            for (int i = m_ParamCount - 1; i >= 0; i--)
                paraminput[i] = operands.Pop();
            object r = inf.Invoke(null, paraminput);
            operands.Push(r);
        }
    }
}
