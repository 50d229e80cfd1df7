/*
 * Function taking a variable that stands for the variable's previous-period value. Its operator
 * records only a "Vorjahr" dependency, not the current value. In code generation it registers the
 * variable with the previous-period caller and emits a call with offset -1. Prev itself throws
 * when invoked.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;

namespace Evdavik.Algebra.Variables
{
    public class PrevExOperator : FuncExOperator
    {
        public PrevExOperator(Arity f) : base(f)
        {
        }

        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsFrom)
        {
            VariableExOperator vop = (VariableExOperator)operands.Pop();
            dependsFrom.Add(vop.Variable.VariableName, "Vorjahr");
        }

        public override void Execute(OpStack operands)
        {
            object res = inf.Invoke(null, operands.GetArguments(arity.pi.Length + 1));
            operands.Push(res);
        }

        public override string ToCodeString(CodeGeneratorArguments args)
        {
            VariableExOperator v = (VariableExOperator)args.stack.Pop();
            // The language is matched by the literal "C#", and any other language throws.
            if (args.language.Language != "C#")
              throw new NotImplementedException("Prev is not implemented in Visual Basic");
            args.PrevPeriodCall.Register(v.Variable.VariableName);
            // Unlike Diff, no check for an empty previous provider is generated.
            return args.PrevPeriodCall.Call(args.language, v.Variable.VariableName, -1, args.CodeCalling.Convention(v.Variable));
        }
    }

    public class PrevFunction : Function
    { 

        public PrevFunction(string name, int precedence, FunctionStyle flags) : base(name, precedence, typeof(PrevFunction).GetMethod("Prev", BindingFlags.Public|BindingFlags.NonPublic|BindingFlags.Static), flags) { }
        public override ExOperator CreateExOperator(Arity f, Type resulttype, int paramcount, bool AllowParamArray)
        {
            return new PrevExOperator(f);
        }
        // ReSharper disable once InconsistentNaming
        public static double Prev(IVariable var1)
        {
            throw new NotSupportedException("Prev is not supported in uncompiled mode");
        }
    }
}
