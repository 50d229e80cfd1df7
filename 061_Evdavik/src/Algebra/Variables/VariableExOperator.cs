/*
 * Turns a variable named in a formula into stack operators. VariableFunction.OverloadCheck
 * type-checks up to m_maxindex integer index arguments, then asks
 * VariableExOperator.CreateOperator for the reading operator. The factory chooses a reference
 * operator, the variable's own custom operator, or a double, scalar, single-index or array
 * operator, by requested type and index count. At run time Execute pushes the value read for the
 * stack's custom context, and ToExpression builds the same read as an expression tree.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Evdavik.Compiler;

namespace Evdavik.Algebra.Variables
{
    /// <summary>
    /// Reads (or, as target of an assignment, writes) a variable; indexes, if any, lie on the operand stack.
    /// </summary>
    public abstract class VariableExOperator : ExOperator, IEquatable<ExOperator>
    {
        protected readonly IVariable m_variable;
        protected readonly Type m_requested;

        protected VariableExOperator(IVariable var, Type requested)
        {
            // A null variable is rejected at construction, so every later member can use
            // m_variable without checks.
            m_variable = var ?? throw new ArgumentNullException(nameof(var));
            m_requested = requested;
        }

        public IVariable Variable => m_variable;
        public Type RequestedType => m_requested;

        /// <summary>Same operator on another variable.</summary>
        public abstract VariableExOperator ReAssign(IVariable newvariable);

        /// <summary>Number of index operands taken from the stack.</summary>
        public virtual int StackLength() => 0;

        /// <summary>Stores the value on top of the stack into the variable.</summary>
        public virtual void Assign(OpStack operands)
        {
            // Pops the value and writes it for the stack's context without any type conversion.
            m_variable[operands.custom] = operands.Pop();
        }

        public override void Execute(OpStack operands)
        {
            // For a requested IVariable the variable object itself is pushed, unconverted and
            // without the null check, so the receiving function reads it as it needs.
            if (m_requested == typeof(IVariable))
            {
                operands.Push(m_variable);
                return;
            }
            // The value is read for operands.custom, and a null value stops with cr_var before it
            // is converted to m_requested.
            operands.Push(TypeConversion(NullCheck(m_variable[operands.custom]), m_requested, m_variable.VariableName));
        }

        public override void ToExpression(OpStack operands)
        {
            if (m_requested == typeof(IVariable))
            {
                operands.Push(Expression.Constant(m_variable, typeof(IVariable)));
                return;
            }
            var variable = Expression.Constant(m_variable, typeof(IVariable));
            // On this path operands.custom holds an Expression, not the data context used by
            // Execute; it is converted to object to fit the indexer's parameter.
            var custom = Expression.Convert((Expression)operands.custom, typeof(object));
            // Indexes lie on the stack as in Execute: the first index is on top.
            int n = StackUse().pop;
            Expression value;
            if (n == 0)
                value = Expression.Property(variable, "Item", custom);
            else
            {
                var indexes = new Expression[n];
                // Popping in order puts the top of the stack into indexes[0]. With two index
                // expressions, the top one becomes indexes[0] and the one below it indexes[1],
                // each converted to int for this[int[], object].
                for (int i = 0; i < n; i++)
                    indexes[i] = Expression.Convert((Expression)operands.Pop(), typeof(int));
                value = Expression.Property(variable, "Item", Expression.NewArrayInit(typeof(int), indexes), custom);
            }
            operands.Push(TypeConversionExpresssion(value, m_requested, m_variable.VariableName));
        }

        public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsfrom)
        {
            // Only the variable's name is recorded; the index operands add no dependency here.
            dependsfrom.Add(m_variable.VariableName);
        }

        public override string ToCodeString(CodeGeneratorArguments args)
        {
            return args.language.FormatVariable(m_variable, args.CodeCalling);
        }

        public override StackUse StackUse()
        {
            // Pops StackLength() index operands (0 in this base class) and pushes one value.
            return new StackUse(StackLength(), 1);
        }

        public virtual bool Equals(ExOperator other)
        {
            // Needs the same runtime operator type, the same variable instance and the same
            // requested type, so a VariableDoubleOperator and a VariableValueOperator on one
            // variable are never equal.
            return other is VariableExOperator v && v.GetType() == GetType() && v.m_variable == m_variable && v.m_requested == m_requested;
        }

        public override string ToString() => m_variable.VariableName;

        /// <summary>A missing value cannot be calculated with.</summary>
        protected object NullCheck(object value)
        {
            // The CalcException carries the variable's name, so the error points to the missing
            // variable.
            if (value == null)
                throw new CalcException(CalcResult.cr_var, m_variable.VariableName);
            return value;
        }

        /// <summary>
        /// Operator for reading <paramref name="var"/> with <paramref name="paramcount"/> indexes; a custom variable may supply its own.
        /// </summary>
        public static ExOperator CreateOperator(IVariable var, Type requested, int paramcount)
        {
            // Order matters: a bare reference wins first, then the variable's custom operator
            // (null means none), then the choice by index count.
            if (requested == typeof(IVariable) && paramcount == 0)
                return new VariableReferenceOperator(var);
            var custom = (var as ICustomVariable)?.CreateOperator(requested, paramcount);
            if (custom != null) return custom;
            switch (paramcount)
            {
                case 0:
                    // The double operator is chosen only when both the requested type and the
                    // variable type are double; it pushes the value without conversion.
                    return requested == typeof(double) && var.VariableType == typeof(double)
                        ? new VariableDoubleOperator(var, requested)
                        : new VariableValueOperator(var, requested);
                case 1:
                    // One index on a rank-0 variable gets the indexed operator, and one index on a
                    // variable of higher rank gets the array operator; two or more indexes always
                    // get the array operator.
                    return var.VariableRank == 0
                        ? new IndexedVariableExOperator(var, requested)
                        : (ExOperator)new ArrayVariableExOperator(var, requested, paramcount);
                default:
                    return new ArrayVariableExOperator(var, requested, paramcount);
            }
        }
    }

    /// <summary>Passes the variable itself (not its value), e.g. to Prev(x), Diff(x) or Exists(x).</summary>
    public class VariableReferenceOperator : VariableExOperator
    {
        public VariableReferenceOperator(IVariable var) : base(var, typeof(IVariable)) { }

        public override VariableExOperator ReAssign(IVariable newvariable)
        {
            return new VariableReferenceOperator(newvariable);
        }
    }

    /// <summary>Reads a scalar variable, converted to the requested type.</summary>
    public class VariableValueOperator : VariableExOperator
    {
        public VariableValueOperator(IVariable var, Type requested) : base(var, requested) { }

        public override VariableExOperator ReAssign(IVariable newvariable)
        {
            return new VariableValueOperator(newvariable, m_requested);
        }
    }

    /// <summary>Reads a scalar double variable.</summary>
    public class VariableDoubleOperator : VariableExOperator
    {
        public VariableDoubleOperator(IVariable var, Type requested) : base(var, requested) { }

        public override void Execute(OpStack operands)
        {
            operands.Push(NullCheck(m_variable[operands.custom]));
        }

        public override VariableExOperator ReAssign(IVariable newvariable)
        {
            return new VariableDoubleOperator(newvariable, m_requested);
        }
    }

    /// <summary>
    /// Makes a variable callable in formulas by its name, either plain or with one index (x[-1] for the previous period).
    /// </summary>
    public class VariableFunction : Function
    {
        protected readonly IVariable m_variable;
        protected readonly int m_maxindex;

        public VariableFunction(IVariable var, FunctionStyle style, int maxindex = 1) : this(var.VariableName, var, style, maxindex) { }

        public VariableFunction(string name, IVariable var, FunctionStyle style, int maxindex = 1)
            : base(name, 0, maxindex > 0 ? new[] { Dummy, Dummy1 } : new[] { Dummy }, style)
        {
            m_variable = var;
            m_maxindex = maxindex;
        }

        /// <summary>
        /// These two methods only give the function its overload signatures: no arguments, and one
        /// int. They throw if called, because OverloadCheck pushes variable operators in their
        /// place.
        /// </summary>
        private static readonly System.Reflection.MethodInfo Dummy = typeof(VariableFunction).GetMethod(nameof(dummy), System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic);
        private static readonly System.Reflection.MethodInfo Dummy1 = typeof(VariableFunction).GetMethod(nameof(dummy1), System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic);
        static object dummy() { throw new InvalidOperationException(); }
        static object dummy1(int index) { throw new InvalidOperationException(); }

        public IVariable Variable => m_variable;

        public override bool OverloadCheck(Type requested, Parameters param, bool precompute, OpStack operations)
        {
            // Too many arguments throws instead of returning false, so no other overload is tried.
            if (param.Count > m_maxindex) throw new CalcException(CalcResult.cr_argument_count, Name);
            if (!Accepts(requested)) return false;
            // The operation count is remembered so that a failed index check can remove the
            // operators already pushed by earlier arguments, leaving the stack as it was.
            int start = operations.Count;
            for (int i = 0; i < param.Count; i++)
                if (!param[i].TypeChecking(typeof(int), precompute, operations))
                {
                    operations.ShrinkTo(start);
                    return false;
                }
            var op = VariableExOperator.CreateOperator(m_variable, requested, param.Count);
            // With isconst set, precompute on and no index, the value is read once now: Execute
            // pushes it onto operations, and Pop takes it back to wrap it as a ConstExOperator.
            if (isconst && precompute && param.Count == 0)
            {
                op.Execute(operations);
                operations.Push(new ConstExOperator(operations.Pop()));
            }
            else operations.Push(op);
            return true;
        }

        bool Accepts(Type requested)
        {
            var vt = m_variable.VariableType;
            // A null request, an IVariable request or a type assignable from the variable's type
            // is accepted directly; for example, object is accepted for a double variable.
            if (requested == null || requested == typeof(IVariable) || requested.IsAssignableFrom(vt))
                return true;
            // only widening conversions, so that e.g. B/4 with a double B is no integer division
            return OverloadResolver.Instance.CanConvert(requested, vt);
        }
    }
}
