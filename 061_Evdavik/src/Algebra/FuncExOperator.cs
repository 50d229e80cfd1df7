/*
 * Operator that calls the method an Arity describes. It consumes ParamCount operands and leaves
 * one result, whether executing, building an expression tree, generating code text or collecting
 * dependencies. Execute invokes the method reflectively with no target instance. Subclasses change
 * ParamCount or Execute for fixed-arity, optional-parameter and params-array calls.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Diagnostics;
using System.Reflection;
using System.Collections.Generic;

using Evdavik.Compiler;
using IlGenerator = System.Reflection.Emit.ILGenerator;
using OpCode = System.Reflection.Emit.OpCodes;

namespace Evdavik.Algebra
{
    [DebuggerDisplay("FuncExOperator {ReturnType.Name} {inf.Name}({ParamCount} Parameters)")]
    public class FuncExOperator : ExOperator
    {
        protected readonly MethodInfo inf;
        protected readonly Arity arity;
        protected readonly int m_ParamCount;

        public FuncExOperator(Arity f)
        {
            if (f == null)
                throw new ArgumentNullException("FuncExOperator - Method");
            this.inf = f.mi;
            this.arity = f;
            m_ParamCount = inf.GetParameters().Length;
        }
        /// <summary>
        /// Lets the operand count differ from the method's declared parameter count, as the
        /// optional-parameter and params-array subclasses need.
        /// </summary>
        public FuncExOperator(Arity f, int nParamCount) : this(f)
        {
            m_ParamCount = nParamCount;
        }

        public override void Execute(OpStack operands)
        {
            object r = inf.Invoke(null, operands.GetArguments(ParamCount));
            operands.Push(r);
        }

        public override void ToExpression(OpStack operands)
        {
            Expression[] args = operands.GetArguments(ParamCount).Cast<Expression>().ToArray();
            operands.Push(arity.ToExpression(args));
        }

        public override StackUse StackUse()
        {
            return new StackUse(ParamCount, 1);
        }


        public virtual int ParamCount { get { return this.m_ParamCount; } }        

        public Type ReturnType { get { return inf.ReturnType; } }

        public override string ToString()
        {
            return this.inf.Name+ "("+ arity.ParameterTypeNames()+ ")";
        }
        public Arity Arity
        {
            get { return this.arity; }
        }
        public override string ToCodeString(CodeGeneratorArguments cga)
        {
            string[] Arguments = new string[ParamCount];
            // Filled from the end, because the last argument is on top of the stack. Each popped
            // operator's ToCodeString may pop its own operands, so nested calls are rebuilt
            // recursively.
            for (int i= Arguments.Length-1;i>=0;i--)
                Arguments[i] = cga.stack.Pop().ToCodeString(cga);
            return cga.language.FormatFunction(Arguments, inf, this);          
        }

        public string FunctionName { get { return inf.Name; } }


        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsfrom)
        {
            // Each popped operand removes its own sub-operands before the next one is popped.
            for(int i=ParamCount-1;i>=0;i--)
            {
                operands.Pop().Dependencies(operands, dependsfrom);
            }
        }
    }
}
