/*
 * Wraps an operator so that executing it pushes the wrapped operator object itself rather than a
 * computed value. Expression and code generation defer to the wrapped operator.
 */
using System;
using System.Collections.Generic;
using Evdavik.Compiler;

namespace Evdavik.Algebra
{
    public class OutputOperator : ExOperator
    {
        public readonly ExOperator op;

        public OutputOperator(ExOperator op)
        {
            this.op = op;
        }

        public override void Execute(OpStack operands)
        {
            operands.Push(op);
        }

        public override void ToExpression(OpStack operands)
        {
            op.ToExpression(operands);
        }

        /// <summary>
        /// Takes no operands and leaves one item, matching the single push in Execute.
        /// </summary>
        public override StackUse StackUse()
        {
            return new StackUse(0, 1);
        }


        public override string ToString()
        {
            return string.Format("[out {0}]", op.ToString());
        }

        public override string ToCodeString(CodeGeneratorArguments args)
        {
            return op.ToCodeString(args);
        }

        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsfrom)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
