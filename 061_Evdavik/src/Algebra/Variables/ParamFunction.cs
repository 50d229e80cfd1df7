/*
 * Function whose only signature is the static Parameter(string), producing a ParamExOperator.
 * Calling Parameter directly throws NotSupportedException.
 */
using System;
using System.Reflection;

namespace Evdavik.Algebra.Variables
{
    public class ParamFunction : Function
    {
        public ParamFunction(string n, int p, FunctionStyle flags) :
            base(n, p, typeof(ParamFunction).GetMethod("Parameter", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static), flags)
        { }

        /// <summary>
        /// Result type, parameter count and param-array flag are ignored; the operator is built
        /// from the arity alone.
        /// </summary>
        public override ExOperator CreateExOperator(Arity f, Type resulttype, int paramcount, bool AllowParamArray)
        {
            return new ParamExOperator(f);
        }

        public static double Parameter(string key)
        {
            throw new NotSupportedException("Param is not supported in uncompiled mode");
        }

    }
}
