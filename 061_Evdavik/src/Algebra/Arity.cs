/*
 * Describes one callable overload of a calculator function by reflecting over a MethodInfo once.
 * It precomputes the parameter types, the optional defaults, the allowed array rank of each
 * parameter and the accepted argument-count range. That range treats a trailing params array as
 * open-ended, bounded by MinParamAttribute or by 256 extra arguments. Function.OverloadCheck asks
 * MatchParameterCount whether a call site fits, and the overload resolver asks MakeParameterList
 * for the types to check the arguments against. An executable operator then comes from
 * DefaultOperator, or a LINQ expression from ToExpression, which prefers a supplied
 * ExpressionCreator over a plain static method call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;

namespace Evdavik.Algebra
{
    [System.Diagnostics.DebuggerDisplay("Arity {ReturnType.Name} {mi.Name}({VariableMinOpCount}..{VariableMaxOpCount})")]
    public sealed class Arity
    {
        public readonly MethodInfo mi;
        public readonly ParameterInfo[] pi;
        /// <summary>
        /// One entry per parameter: the rank from AllowRankAttribute on array parameters, otherwise
        /// 0.
        /// </summary>
        public readonly int[] AllowRank;
        public readonly Type[] ParameterTypes;
        public readonly bool ParameterLess;

        public readonly bool VariableParamCount;
        /// <summary>
        /// Inclusive range of argument counts, derived in the constructor; for methods without a
        /// params array the maximum equals the declared parameter count.
        /// </summary>
        public readonly int VariableMinOpCount;
        public readonly int VariableMaxOpCount;
        public readonly Type VariableElementType;
        public readonly Type ReturnType;

        public readonly bool OptionalParameters;
        /// <summary>
        /// The default value of every parameter, filled only when at least one parameter is
        /// optional, otherwise null.
        /// </summary>
        public readonly object[] DefaultParameters;

        public readonly ExpressionCreator expressionCreator;

        /// <summary>
        /// Wraps one expression-building delegate taking one, two or three operands; only the
        /// delegate matching the constructor used is set.
        /// </summary>
        public class ExpressionCreator
        {
            readonly Func<Expression, Expression> m_func1;
            readonly Func<Expression, Expression, Expression> m_func2;
            readonly Func<Expression, Expression, Expression, Expression> m_func3;

            public ExpressionCreator(Func<Expression, Expression> func)
            {
                this.m_func1 = func;
                this.m_func2 = null;
                this.m_func3 = null;
            }

            public ExpressionCreator(Func<Expression, Expression, Expression> func)
            {
                this.m_func1 = null;
                this.m_func2 = func;
                this.m_func3 = null;
            }

            public ExpressionCreator(Func<Expression, Expression, Expression, Expression> func)
            {
                this.m_func1 = null;
                this.m_func2 = null;
                this.m_func3 = func;
            }


            /// <summary>
            /// Dispatches on the operand count, so the count must match the constructor used: a
            /// count of 1 to 3 that differs from it finds a null delegate, and 0 or more than 3
            /// throws NotSupportedException.
            /// </summary>
            public Expression Create(Expression[] parameter)
            {
                switch (parameter.Length)
                {
                    case 1: return m_func1(parameter[0]);
                    case 2: return m_func2(parameter[0], parameter[1]);
                    case 3: return m_func3(parameter[0], parameter[1], parameter[2]);
                }
                throw new NotSupportedException();
            }
        }

        public Arity(MethodInfo methodInfo, ExpressionCreator ec)
        {
            mi = methodInfo;
            pi = methodInfo.GetParameters();
            ReturnType = methodInfo.ReturnType;
            AllowRank = new int[pi.Length];
            for (int i=0; i < pi.Length; i ++)
            {
                if (pi[i].ParameterType.IsArray)
                {
                    // Attributes are read only for array parameters, so non-array parameters keep
                    // rank 0.
                    var attr = pi[i].GetCustomAttributes(typeof(AllowRankAttribute), false);
                    if (attr.Length >= 1)
                        AllowRank[i] = (attr[0] as AllowRankAttribute).Rank;
                }
            }
            ParameterTypes = pi.Select(x => x.ParameterType).ToArray();
            ParameterLess = pi.Length == 0;
            OptionalParameters = pi.Any(x => x.IsOptional);
            if (OptionalParameters)
            {
                DefaultParameters = pi.Select(x => x.DefaultValue).ToArray();
            }

            // Only the last parameter is tested, and only when there is one, so a parameterless
            // method is never variable.
            VariableParamCount = !ParameterLess && VariableParamArray(pi[pi.Length - 1]);

            if (OptionalParameters && VariableParamCount)
                throw new System.InvalidOperationException("combination of optional parameters and param arrays are not supported");

            // Counts the fixed parameters: all of them, minus the trailing params array when there
            // is one.
            int fixedlen = mi.GetParameters().Length;
            if (VariableParamCount)
            {
                --fixedlen;
                var x = mi.GetParameters().Last().GetCustomAttributes(typeof(MinParamAttribute), true);
                if (x.Length > 0)
                {
                    // Example: f(double a, [MinParam(1)] params double[] r) has one fixed
                    // parameter, so it accepts 2 to 257 arguments; a Max above 0 replaces the 256
                    // cap with fixed count plus Max.
                    VariableMinOpCount = fixedlen + (x[0] as MinParamAttribute).Min;
                    if ((x[0] as MinParamAttribute).Max > 0)
                        VariableMaxOpCount = fixedlen + (x[0] as MinParamAttribute).Max;
                    else
                        VariableMaxOpCount = fixedlen + 256;
                }
                else
                {
                    // Without MinParamAttribute the params array may be empty and may take up to
                    // 256 extra arguments.
                    VariableMinOpCount = fixedlen;
                    VariableMaxOpCount = fixedlen + 256;
                }
                var t = ParameterTypes[ParameterTypes.Length - 1];
                if (!t.IsArray)
                {
                    throw new InvalidProgramException("Variable Param Count expected Last Parameter to be an array");
                }
                VariableElementType = t.GetElementType();
            }
            else
            {
                // Example: f(double a, double b = 2) accepts 1 or 2 arguments.
                VariableMinOpCount = OptionalParameters ?
                    pi.Count(x => !x.IsOptional) :
                    fixedlen;
                VariableMaxOpCount = fixedlen;
            }
            this.expressionCreator = ec;
        }

        public Arity(MethodInfo methodInfo)
            : this(methodInfo, null)
        {

        }

        /// <summary>
        /// True when the count lies inside the inclusive range, e.g. 1 or 2 for the
        /// optional-parameter example above.
        /// </summary>
        internal bool MatchParameterCount(int expected)
        {
            return VariableMinOpCount <= expected && expected <= VariableMaxOpCount;
        }

        /// <summary>
        /// Returns one type per actual argument. Callers pass only counts accepted by
        /// MatchParameterCount, which keeps expected at or above the fixed parameter count.
        /// </summary>
        internal Type[] MakeParameterList(int expected)
        {
            if (VariableParamCount)
            {
                var x = new Type[expected];
                Array.Copy(ParameterTypes, x, ParameterTypes.Length - 1);
                // Example: (Double, params Double[]) with 4 arguments yields Double four times,
                // because the array slot is replaced by its element type.
                for (int i = ParameterTypes.Length - 1; i < expected; i++)
                    x[i] = VariableElementType;
                return x;
            }
            else
            {
                if (expected == ParameterTypes.Length)
                {
                    return ParameterTypes;
                }
                else
                {
                    // With fewer arguments than parameters, the trailing optional parameters are
                    // dropped; e.g. 1 argument to (Double, Double = 2) gives just Double.
                    var x = new Type[expected];
                    Array.Copy(ParameterTypes, x, expected);
                    return x;
                }
            }
        }
        /// <summary>
        /// Formats the signature for error messages: optional parameters as [Type=default], a
        /// trailing params array as "Element; ...", all joined by "; ", e.g. "Double; [Double=2]".
        /// </summary>
        public string ParameterTypeNames()
        {
            var blist = new List<string>();
            foreach (var x in pi)
            {
                if (x.IsOptional)
                {
                    blist.Add(String.Format("[{0}={1}]", x.ParameterType.Name, x.DefaultValue));
                }
                else if (x == pi[pi.Length - 1] && VariableParamArray(x))
                {
                    blist.Add(String.Format("{0}; ...", x.ParameterType.GetElementType().Name));
                }
                else
                {
                    blist.Add(x.ParameterType.Name);
                }
            }
            return String.Join("; ", blist.ToArray());
        }


        /// <summary>
        /// Builds the operator through FastFuncExOperator on first use and returns the same cached
        /// instance afterwards.
        /// </summary>
        public ExOperator DefaultOperator()
        {
            if (m_operator == null) m_operator = FastFuncExOperator.Create(this);
            return m_operator;
        }

        ExOperator m_operator;

        /// <summary>
        /// A supplied ExpressionCreator takes precedence; otherwise the method is called as a
        /// static method with the given argument expressions.
        /// </summary>
        public Expression ToExpression(Expression[] parameters)
        {
            if (expressionCreator != null)
                return expressionCreator.Create(parameters);

            return Expression.Call(mi, parameters);
        }

        #region STATIC METHODS

        /// <summary>
        /// A params array is a one-dimensional array parameter that carries ParamArrayAttribute.
        /// </summary>
        internal static bool VariableParamArray(ParameterInfo pi)
        {
            return pi.ParameterType.IsArray &&
                   pi.ParameterType.GetArrayRank() == 1 &&
                   pi.GetCustomAttributes(typeof(ParamArrayAttribute), false).Length > 0;
        }

        /// <summary>
        /// Static form of the VariableParamCount test, for a method not yet wrapped in an Arity.
        /// </summary>
        public static bool XVariableParamCount(MethodInfo mi)
        {
            if (mi.GetParameters().Length == 0)
                return false;

            return VariableParamArray(mi.GetParameters().Last());
        }

        /// <summary>
        /// Expects at least one parameter, since Last() throws on none, and treats the last
        /// parameter as the variable one, adding its MinParamAttribute minimum to the fixed count.
        /// </summary>
        public static int XVariableMinOpCount(MethodInfo mi)
        {
            var m = mi.GetParameters().Last().GetCustomAttributes(typeof (MinParamAttribute), true);
            int fixedLen = mi.GetParameters().Length - 1;

            if (m.Length > 0)
            {
                return fixedLen + (m[0] as MinParamAttribute).Min;
            }
            else
            {
                return fixedLen;
            }
        }



        #endregion
    }
}
