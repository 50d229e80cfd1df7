/*
 * Parser-side function for an indexed variable. Its two placeholder signatures, one with no index
 * and one with a single integer index, only give the overload resolver shapes to match, and both
 * throw if invoked. OverloadCheck replaces the function entry on the operation stack with an
 * ArrayVariableExOperator. When the function is constant and precomputing is on, it instead pushes
 * a ConstExOperator holding the value read at once.
 */
using System;
using System.Reflection;

namespace Evdavik.Algebra.Variables
{
    public class ArrayVariableFunction : Function
    {
        protected IVariable m_variable;

        /// <summary>
        /// OverloadCheck matches against this static array, even in subclasses that pass other
        /// methods to the protected constructor.
        /// </summary>
        private static readonly Arity[] MethodArray =
        {
            new Arity(typeof(ArrayVariableFunction).GetMethod("dummy", BindingFlags.Static | BindingFlags.NonPublic)),
            new Arity(typeof(ArrayVariableFunction).GetMethod("dummy1", BindingFlags.Static | BindingFlags.NonPublic)),
        };


        public ArrayVariableFunction(IVariable var, FunctionStyle style=FunctionStyle.noprecompute) : base(var.VariableName, 0, MethodArray, style)
        {
            m_variable = var;
        }

        protected ArrayVariableFunction(IVariable var, MethodInfo[] methods, FunctionStyle style = FunctionStyle.noprecompute) : base(var.VariableName, 0, methods, style)
        {
            m_variable = var;
        }


        protected static double dummy()
        {
            throw new InvalidOperationException();
        }

        protected static double dummy1(int index)
        {
            throw new InvalidOperationException();
        }

        public override string ToString()
        {
            return null;
        }

        public override bool OverloadCheck(Type requested, Parameters param, bool precompute, OpStack operations)
        {
            // More than one argument is an error rather than a non-match. A request for any type
            // but double returns false, so other overloads can still be tried.
            if (param.Count > 1) throw new CalcException(CalcResult.cr_argument_count);
            if (requested != typeof(double))
                return false;
            tcresult res = tcresult.wrongparameter;
            for (int i = 0; i < MethodArray.Length; i++)
            {
                // If several entries accept the argument count, the check of the last one decides
                // res.
                if (MethodArray[i].MatchParameterCount(param.Count))
                {
                    res = OverloadResolver.Instance.ParameterCheck(this, m_variable.VariableType, param, MethodArray[i], precompute&!noprecompute, operations);
                }
            }
            if (res != tcresult.ok) return false;
            // The top entry is removed here so the operator built below takes its place.
            operations.Pop();

            if (isconst & precompute)
            {
                // The element is read at once from the operation stack, which must hold
                // param.Count integer indexes on top, and the result is wrapped as a constant.
                new ArrayVariableExOperator(m_variable, requested, param.Count).Execute(operations);
                operations.Push(new ConstExOperator(operations.Pop()));
            }
            else operations.Push(new ArrayVariableExOperator(m_variable, requested, param.Count));
            return true;
        }


    }
}
