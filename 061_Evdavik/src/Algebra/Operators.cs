/*
 * Parse-tree nodes for function applications and literal operands, plus a record of stack pops and
 * pushes. An Operator collects operand nodes through AddOp and resolves itself through its
 * Function's overload check. A ConstantOperand converts its text to the requested type and emits
 * it as a constant. Unary plus and minus functions are provided with double and int overloads.
 */
using System;
using Evdavik.Algebra.Variables;
using System.Reflection;

namespace Evdavik.Algebra
{
    [System.Diagnostics.DebuggerDisplay("StackUse Pop:{pop} Push{push}")]
    public readonly struct StackUse
    {
        public readonly int pop;
        public readonly int push;

        public StackUse(int pop, int push)
        {
            this.pop = pop;
            this.push = push;
        }

        /// <summary>
        /// Net change in stack depth, e.g. popping 2 and pushing 1 gives -1.
        /// </summary>
        public int StackGrowth
        {
            get { return push - pop; }
        }
    }
    public class Operator : Literal 
    {
        protected Function m_operator;
        protected readonly Parameters m_Params;

        protected static double Minus(double r)
        {
            return -r;
        }

        protected static double Plus(double r)
        {
            return r;
        }

        protected static int IMinus(int r)
        {
            return -r;
        }

        protected static int IPlus(int r)
        {
            return r;
        }


        /// <summary>
        /// Builds a new Function on every get, listing the double overload before the int one so
        /// that OverloadCheck tries it first.
        /// </summary>
        public static Function MinusFunction
        {
            get
            {
                return new Function("-", 0, new MethodInfo[] { typeof(Operator).GetMethod("Minus", BindingFlags.Static | BindingFlags.NonPublic),
                                                     typeof(Operator).GetMethod("IMinus", BindingFlags.Static | BindingFlags.NonPublic) }, Function.FunctionStyle.None, (FnLangParam)"-");
            }
        }

        public static Function PlusFunction
        {
            get
            {
                return new Function("+", 0, new MethodInfo[] { typeof(Operator).GetMethod("Plus", BindingFlags.Static | BindingFlags.NonPublic),
                                                     typeof(Operator).GetMethod("IPlus", BindingFlags.Static | BindingFlags.NonPublic) }, Function.FunctionStyle.None, (FnLangParam)"+");
            }
        }

        /// <summary>
        /// Requires a function; the operands start empty and are added through AddOp.
        /// </summary>
        public Operator(LiteralType style, Function function) : base(style)
        {
            if (function == null)
                throw new ArgumentNullException("operator.function");
            m_operator = function;
            m_Params = new Parameters();
        }

        public override bool TypeChecking(Type requested, bool precompute, OpStack operations)
        {
            return m_operator.OverloadCheck(requested, m_Params, precompute, operations);
        }

        public int Precedence { get { return m_operator.Precedence; } }

        /// <summary>
        /// Replaces each operand with its own ParsePrecedence result, recursing through the tree,
        /// and keeps this node itself.
        /// </summary>
        public override Literal ParsePrecedence()
        {
            for (int i = 0; i < m_Params.Count; i++)
            {
                m_Params[i] = m_Params[i].ParsePrecedence();
            }

            return this;
        }


        public string Name { get { return m_operator.Name; } }

        /// <summary>
        /// A list separator among the operands is reported as an argument-count error for this
        /// function.
        /// </summary>
        public void AddOp(Literal pOp)
        {
            if (pOp.IsListSeparator) throw new CalcException(CalcResult.cr_argument_count, Name);

            m_Params.Add(pOp);
        }

        public int MinOpCount { get { return m_operator.MinOpCount; } }

        public int MaxOpCount { get { return m_operator.MaxOpCount; } }

        public Function GetOperator()
        {
            return m_operator;
        }

        /// <summary>
        /// Swaps the function and keeps the operands already collected.
        /// </summary>
        public void SetOperator(Function function)
        {
            m_operator = function;
        }

        public override string ToString()
        {
            return m_operator.ToString() + m_Params.ToString();
        }
    }

    public class ConstantOperand : Literal 
    {
        public System.Globalization.NumberFormatInfo NumberFormatInfo { get; set; }
        protected string m_operand;

        public ConstantOperand(string operand)
            : base(LiteralType.OPERAND)
        {
            m_operand = operand;
        }

        /// <summary>
        /// Conversion uses NumberFormatInfo when it is set; on failure nothing is pushed, and false
        /// lets the overload resolver try another overload.
        /// </summary>
        public override bool TypeChecking(Type requested, bool precompute, OpStack operations)
        {
            object r;

            if (ConvertString.TryConvertTo(m_operand, requested, out r, NumberFormatInfo))
            {
                operations.Push(new ConstExOperator(r));
                return true;
            }

            return false;
        }

        public override string ToString()
        {
            return m_operand;
        }
    }
}
