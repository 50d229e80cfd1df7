/*
 * Function taking a variable whose operator records dependencies on the variable and on its
 * "Exists" entry. For every target language it generates an Exists call with the variable name.
 * The static Exists method only supplies the signature and throws when invoked.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;

namespace Evdavik.Algebra.Variables
{
    public class ExistsExOperator : FuncExOperator
    {
        public ExistsExOperator(Arity f) : base(f)
        {
        }

        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsFrom)
        {
            // Only the top operand is popped, and it must be a VariableExOperator or the cast
            // throws.
            VariableExOperator vop = (VariableExOperator)operands.Pop();
            dependsFrom.Add(vop.Variable.VariableName);
            dependsFrom.Add(vop.Variable.VariableName, "Exists");
        }

        public override void Execute(OpStack operands)
        {
            object res = inf.Invoke(null, operands.GetArguments(arity.pi.Length + 1));
            operands.Push(res);
        }

        public override string ToCodeString(CodeGeneratorArguments args)
        {
            VariableExOperator v = (VariableExOperator)args.stack.Pop();

            // Unlike Diff and Prev, the output does not depend on the target language.
            return $"Exists(\"{v.Variable.VariableName}\")";
        }
    }

    public class ExistsFunction : Function
    { 
        public ExistsFunction(string n, int p, FunctionStyle flags)
            : base(n, p, typeof(ExistsFunction).GetMethod("Exists", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static), flags) { }
        public override ExOperator CreateExOperator(Arity f, Type resulttype, int paramcount, bool AllowParamArray)
        {
            return new ExistsExOperator(f);
        }

        // ReSharper disable once InconsistentNaming
        public static double Exists(IVariable var1)
        {
            throw new NotSupportedException("Exists is not supported in uncompiled mode");
        }

    }
}
