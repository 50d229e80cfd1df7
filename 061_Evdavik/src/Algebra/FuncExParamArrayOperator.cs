/*
 * Calls a method with a params array by packing the surplus operands into a typed array passed as
 * the last argument.
 */
using System;

namespace Evdavik.Algebra
{
    public class FuncExParamArrayOperator : FuncExOperator
    {
        protected readonly int m_ParamArrayLength;
        protected readonly Type m_ParamArrayType;

        public FuncExParamArrayOperator(Arity f, int paramcount)
            : base(f, paramcount)
        {
            // For example, (int a, params double[] rest) called with 4 operands has 2 declared
            // parameters, so 4 - 2 + 1 = 3 operands go into the array.
            m_ParamArrayLength = paramcount - f.pi.Length + 1;
            m_ParamArrayType = f.VariableElementType;
        }
        public override void Execute(OpStack operands)
        {
            object[] operandargs = operands.GetArgumentsEmpty(arity.pi.Length);
            Array paramArguments = Array.CreateInstance(m_ParamArrayType, m_ParamArrayLength);
            operandargs[operandargs.Length - 1] = paramArguments;

            // The array's elements are on top of the stack, so they are popped first, in reverse
            // order.
            for (int i = paramArguments.Length - 1; i >= 0; i--)
                paramArguments.SetValue(operands.Pop(), i);
            for (int i = operandargs.Length - 2; i >= 0; i--)
                operandargs[i] = operands.Pop();
            object r = inf.Invoke(null, operandargs);
            operands.Push(r);
        }
    }
}
