/*
 * Abstract base of the engine's compiled operations. Each operation can execute directly on an
 * OpStack, push an equivalent LINQ expression node, report the names it depends on, render itself
 * as code, and state its stack use. The static MethodInfo fields are resolved once for use in
 * expression trees. The two protected helpers convert a value at run time or inside an expression
 * tree, and report failures as CalcException tagged with an error position.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Evdavik.Compiler;
using System.Linq.Expressions;
using System.Globalization;

namespace Evdavik.Algebra
{
    [CLSCompliant(true)]
    public abstract class ExOperator
    {
        /// <summary>
        /// The double.Parse(string, NumberStyles, IFormatProvider) overload, called by
        /// TypeConversionExpresssion when a string has to become a double.
        /// </summary>
        protected static MethodInfo parseMethod = typeof(double).GetMethod("Parse", new Type[] { typeof(string), typeof(NumberStyles), typeof(IFormatProvider) });
        protected static MethodInfo toStringMethod = typeof(object).GetMethod("ToString", new Type[] {});
        protected static MethodInfo convertMethod = typeof(Convert).GetMethod("ChangeType", new Type[] { typeof(object), typeof(Type) });

        public abstract void Execute(OpStack operands);

        public abstract void ToExpression(OpStack operands);

        public abstract void Dependencies(Stack<ExOperator> operands, DependencyList dependsfrom);

        public abstract string ToCodeString(CodeGeneratorArguments args);
        
        /// <summary>
        /// Executable sums these results to check a program and to size its stack.
        /// </summary>
        public abstract StackUse StackUse();

        protected object TypeConversion(object orgvalue, Type requested, string errorposition)
        {
            // A boxed double is returned as it is. A string is parsed with NumberStyles.Any and
            // the current culture, so the accepted decimal separator follows the thread's culture,
            // unlike ConvertString's invariant parsing.
            if (requested == typeof(double))
            {
                var d = orgvalue as double?;
                if (d != null) return d.Value;
                var val = orgvalue as string;
                if (val != null)
                {
                    // An empty string is reported as cr_empty instead of cr_num, which lets a
                    // caller tell a missing value from a malformed one.
                    if (val == string.Empty)
                        throw new CalcException(CalcResult.cr_empty, errorposition);

                    double dval;
                    if (double.TryParse(val, NumberStyles.Any, CultureInfo.CurrentCulture, out dval))
                    {
                        return dval;
                    }
                    throw new CalcException(CalcResult.cr_num, errorposition);
                }
            }
            else if (requested == typeof(string))
            {
                return orgvalue.ToString();
            }
            // Other target types, and a double request whose value is neither a double nor a
            // string, for example a boxed int 3, go through ChangeType. Any failure there is
            // reported as cr_ref.
            try
            {
                return Convert.ChangeType(orgvalue, requested);
            }
            catch (Exception)
            {
                throw new CalcException(CalcResult.cr_ref, errorposition);
            }
        }

        protected Expression TypeConversionExpresssion(Expression orgvalue, Type requested, string errorposition)
        {
            // When the types already match, no conversion node is added.
            if (orgvalue.Type == requested)
                return orgvalue;
            else if (requested == typeof(double) && orgvalue.Type == typeof(string))
            {
                // The culture is captured as a constant when the tree is built, not when it runs.
                // A bad string here raises the parse exception itself rather than a CalcException.
                return Expression.Call(parseMethod, orgvalue, Expression.Constant(NumberStyles.Any), Expression.Constant(CultureInfo.CurrentCulture));
            }
            else if (requested == typeof(string))
            {
                return Expression.Call(orgvalue, toStringMethod);
            }
            // Boxes the value to object, calls ChangeType and casts the result back, so the node's
            // static type is the requested one.
            return Expression.Convert(Expression.Call(convertMethod, Expression.Convert(orgvalue, typeof(object)),Expression.Constant(requested)), requested);
        }
    }
}
