/*
 * Converts the single operand on top of the stack to the requested type, at run time through
 * TypeConversion and in expression trees through TypeConversionExpresssion, passing the method
 * name along.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Evdavik.Algebra
{
    public class TypeConversionOperator : FuncExOperator
    {
        readonly Type requested;

        public TypeConversionOperator(Arity f, Type required)
            : base(f)
        {
            this.requested = required;
        }

        public override void Execute(OpStack operands)
        {

            // Pops one value and pushes its converted form, matching StackUse(1, 1).
            operands.Push(TypeConversion(operands.Pop(), requested, inf.Name));
        }

        public override void ToExpression(OpStack operands)
        {
            // The popped operand is already an Expression, built by earlier operators.
            operands.Push(TypeConversionExpresssion((Expression)operands.Pop(), requested, this.inf.Name));
        }

        public override StackUse StackUse()
        {
            return new StackUse(1, 1);
        }

        /// <summary>
        /// Pops the single operand that StackUse consumes and collects its dependencies.
        /// </summary>
        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsfrom)
        {
            operands.Pop().Dependencies(operands, dependsfrom);
        }
    }
}
