/*
 * Operator that works only in generated code: evaluating it or gathering dependencies throws, and
 * ToCodeString pops a constant operand and emits member access on the relation name.
 */
using Evdavik.Compiler;
using Evdavik.Properties;
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Evdavik.Algebra.Optimization
{
    [DebuggerDisplay("RelationExOperator {name} of {relation}")]
    public class RelationExOperator : FuncExOperator
    {
        private String relation;
        public RelationExOperator(String relation, Arity f) : base(f) { this.relation = relation; }

        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsFrom)
        {
            throw new NotSupportedException("Relation is not supported in uncompiled mode");
        }
        public override void Execute(OpStack operands)
        {
            throw new NotSupportedException("Relation is not supported in uncompiled mode");
        }


        public override string ToCodeString(CodeGeneratorArguments cga)
        {
            // The top of the stack must be a ConstExOperator or the cast throws; for relation
            // "param" and operand x the output is "param.x".
            var o =(ConstExOperator) cga.stack.Pop();
            return String.Format("{0}.{1}",relation,o.ToString());
        }
    }
}
