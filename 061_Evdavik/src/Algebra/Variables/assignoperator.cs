/*
 * Performs an assignment in three paths. Direct execution hands the stack to the target
 * VariableExOperator, expression building wraps Expression.Assign around an IndexExpression
 * target, and code generation emits an "a = b;" statement line.
 */
using System.Collections.Generic;
using System.Linq.Expressions;
using Evdavik.Compiler;

namespace Evdavik.Algebra.Variables
{
    public class AssignOperator : ExOperator
    {
        /// <summary>
        /// The assignment adds no dependencies of its own.
        /// </summary>
        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsFrom)
        {
        }

        public override void Execute(OpStack operands)
        {
            object temp = operands.Pop();
            // The target must be on top, and the remaining entries must number exactly its
            // StackLength plus one value. For example, two indexes need three entries beneath the
            // target.
            if (!(temp is VariableExOperator))
                throw new CalcException(CalcResult.cr_syntax, "target of assignment is not a variable");
            if (operands.Count - 1 != ((VariableExOperator)temp).StackLength())
                throw new CalcException(CalcResult.cr_syntax, "error in assignment");
            ((VariableExOperator)temp).Assign(operands);
        }

        public override void ToExpression(OpStack operands)
        {
            IndexExpression lvalue = operands.Pop() as IndexExpression;
            if (lvalue == null)
                throw new CalcException(CalcResult.cr_syntax, "target of assignment is not a variable");
            // The right-hand side is the entry beneath the target.
            operands.Push(Expression.Assign(lvalue, (Expression)operands.Pop()));

        }

        public override StackUse StackUse()
        {
            return new StackUse(2, 0);
        }

        public override string ToCodeString(CodeGeneratorArguments cga)
        {
            // Interpolation pops left to right, so the first popped entry becomes the left-hand
            // side.
            return $"{cga.stack.Pop().ToCodeString(cga)} = {cga.stack.Pop().ToCodeString(cga)};\n";
        }
    }
}
