/*
 * Operators for a variable read with a single integer index. The base operator pops the index,
 * rejects fractional doubles requested as int, and converts the value. The double subclass pushes
 * the raw element unconverted. For dependency analysis the index must reduce to a constant: 0
 * means the current value, any other value the "Vorjahr" entry.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Algebra.Variables
{
    /// <summary>
    /// Skips the integer check, null check and type conversion of its base. ReAssign, inherited
    /// unchanged, returns a base operator.
    /// </summary>
    public class IndexedVariableDoubleOperator : IndexedVariableExOperator
    {

        public IndexedVariableDoubleOperator(IVariable var, Type requested) : base(var, requested) { }

        public override void Execute(OpStack operands)
        {
            int[] sv = { (int)operands.Pop() };
            operands.Push(m_variable[sv, operands.custom]);
        }

    }

    public class IndexedVariableExOperator : VariableExOperator
    {

        public IndexedVariableExOperator(IVariable var, Type requested) : base(var, requested) { }

        public override VariableExOperator ReAssign(IVariable newvariable)
        {
            return new IndexedVariableExOperator(newvariable, m_requested);
        }

        public override void Assign(OpStack operands)
        {
            // Assignment ignores any index and writes through the unindexed indexer.
            m_variable[operands.custom] = operands.Pop();
        }

 
        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsFrom)   // Extract all variables from operators
        {
            // Accepts a constant directly, or an IndexFunction whose argument is a constant,
            // possibly wrapped in IMinus. For example, IndexFunction over IMinus over 1 yields the
            // constant 1, which is nonzero, so the dependency goes to Vorjahr.
            ExOperator index = operands.Pop();
            if (!(index is ConstExOperator)) {
                if (index is FuncExOperator func && func.FunctionName == "IndexFunction") {
                    index = operands.Pop();
                    if (index is FuncExOperator func1 && func1.FunctionName == "IMinus") {

                        index = operands.Pop();
                    }
                }

                if (!(index is ConstExOperator)) throw new NotSupportedException("nonconstant index");
            }
        
            if ((int)(index as ConstExOperator).Constant == 0)
                dependsFrom.Add(m_variable.VariableName);
            else dependsFrom.Add(m_variable.VariableName, "Vorjahr");
        }


        public override void Execute(OpStack operands)
        {
            int[] sv = { (int)operands.Pop() };

            // For example, a stored 2.5 requested as int throws, while 3.0 passes.
            if (m_variable.VariableType == typeof(double) & m_requested == typeof(int))
                if (Math.IEEERemainder((double)m_variable[sv, operands.custom], 1) != 0)
                    throw new InvalidCastException(String.Format("{0} cannot be converted to integer", m_variable[sv, operands.custom]));

            // Requesting IVariable pushes the variable itself, after the index has already been
            // popped.
            if (m_requested == typeof(IVariable)) {
                operands.Push(m_variable); return;
            }

            operands.Push(TypeConversion(NullCheck(m_variable[sv, operands.custom]), m_requested, String.Empty));
        }

        public override StackUse StackUse()
        {
            return new StackUse(1, 1);
        }


        public override bool Equals(ExOperator other)
        {
            return false;
        }

        public override string ToCodeString(Evdavik.Compiler.CodeGeneratorArguments cga)
        {
            return cga.language.FormatIndexedVariable(m_variable, cga);
        }
    }
}
