/*
 * Literal operand of a postfix program. Executing it pushes the stored value, expression building
 * pushes a constant expression, and code generation formats the value for the target language. It
 * consumes nothing, produces one value and has no dependencies.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Linq.Expressions;

using Evdavik.Compiler;

namespace Evdavik.Algebra
{
    [DebuggerDisplay("ConstExOperator const:={Constant} ({constant.GetType().Name})")]
    public class ConstExOperator : ExOperator, IEquatable<ExOperator>
    {
        readonly object constant;

        public ConstExOperator(object c)
        {
            this.constant = c;
        }

        public object Constant
        {
            get
            {
                return constant;
            }
        }


        public override void Execute(OpStack operands)
        {
            operands.Push(constant);
        }

        public override void ToExpression(OpStack operands)
        {
            operands.Push(Expression.Constant(this.constant));
        }

        public override StackUse StackUse()
        {
            return new StackUse(0, 1);
        }


        public override string ToString()
        {

            return this.constant.ToString();
        }

        public override string ToCodeString(CodeGeneratorArguments args)
        {
            return args.language.FormatConstant(constant);
        }

        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsfrom)
        {
            
        }

        /// <summary>
        /// Only another ConstExOperator can be equal, and then only when the values compare equal
        /// via Equals. An int 2 and a double 2.0 therefore differ.
        /// </summary>
        public bool Equals(ExOperator other)
        {
            if ((other is ConstExOperator) == false) return false;
            return this.constant.Equals((other as ConstExOperator).constant);
        }
    }
}
