/*
 * Function taking a variable whose generated code subtracts the variable's previous-period value
 * from its current one. For dependency analysis it records both the variable and its "Vorjahr"
 * entry. The static Diff method only supplies the signature and throws when invoked.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;

namespace Evdavik.Algebra.Variables
{
    public class DiffExOperator : FuncExOperator
    {
        public DiffExOperator(Arity f) : base(f)
        {
        }

        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsFrom)
        {
            // The cast throws unless the top operand on the dependency stack is a
            // VariableExOperator.
            VariableExOperator vop = (VariableExOperator)operands.Pop();
            dependsFrom.Add(vop.Variable.VariableName);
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

            // For C#, the variable is registered with the previous-period caller, which is called
            // with offset -1 and the calling-convention suffix c. Unless bAssumeVorjahrNotEmpty is
            // set, the result is 0.0 whenever the previous provider is null. Other languages get
            // an Aenderung call naming the variable.
            if (args.language.Language == CSharpFormatter.ID)
            {
                args.PrevPeriodCall.Register(v.Variable.VariableName);
                // The cast assumes the registered previous-period caller is a PrevPeriod.
                PrevPeriod pp = (PrevPeriod)args.PrevPeriodCall;
                string c=args.CodeCalling.Convention(v.Variable);
                if (pp.bAssumeVorjahrNotEmpty)
                    return $"({v.Variable.VariableName}{c} - {pp.Call(args.language, v.Variable.VariableName, -1, c)})";
                else
                    return $"((((IPreviousProvider)this).Previous.IsNull) ? 0.0 :({v.Variable.VariableName}{c} - {pp.Call(args.language, v.Variable.VariableName, -1, c)}))";

            }
            else return $"Aenderung(\"{v.Variable.VariableName}\")";


        }
    }

    public class DiffFunction : Function
    { 
        public DiffFunction(string name, int precedence, FunctionStyle flags) : base(name, precedence, typeof(DiffFunction).GetMethod("Diff", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static), flags) { }
        public override ExOperator CreateExOperator(Arity f, Type resulttype, int paramcount, bool AllowParamArray)
        {
            return new DiffExOperator(f);
        }

        // ReSharper disable once InconsistentNaming
        public static double Diff(IVariable var1)
        {
            throw new NotSupportedException("Diff is not supported in uncompiled mode");
        }

    }
}
