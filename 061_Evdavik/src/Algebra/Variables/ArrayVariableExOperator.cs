/*
 * Reads or writes one element of a multi-dimensional variable. It pops paramcount integer indexes
 * off the operand stack, and the first pop becomes the first index. To read, it converts the
 * element to the requested type and pushes it. To write, it stores the next popped value.
 */
using System;

namespace Evdavik.Algebra.Variables
{
    public class ArrayVariableExOperator : VariableExOperator
    {
        protected readonly int paramcount;

        public ArrayVariableExOperator(IVariable var, Type requested, int paramcount) : base(var, requested)
        {
            this.paramcount = paramcount;
        }

        public override VariableExOperator ReAssign(IVariable newvariable)
        {
            return new ArrayVariableExOperator(newvariable, m_requested, paramcount);
        }

        public override void Assign(OpStack operands)
        {
            int[] sv = new int[paramcount];
            for (int i = 0; i < paramcount; i++)
                sv[i] = (int)operands.Pop();
            // The value to store lies below the indexes, so it is popped only after all of them.
            m_variable[sv, operands.custom] = operands.Pop();
        }

        public override void Execute(OpStack operands)
        {
            int[] sv = new int[paramcount];
            for (int i = 0; i < paramcount; i++)
                sv[i] = (int)operands.Pop();
            operands.Push(TypeConversion(m_variable[sv, operands.custom], m_requested, String.Empty));

        }

        /// <summary>
        /// AssignOperator compares this count with the stack depth before calling Assign, expecting
        /// the indexes plus one value.
        /// </summary>
        public override int StackLength()
        {
            return paramcount;
        }

        public override bool Equals(ExOperator other)
        {
            return false;
        }


    }
}
