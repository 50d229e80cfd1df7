/*
 * Boolean counterpart of ParamFunction. Its only signature is BoolParameter(string), it builds a
 * ParamExOperator from the matched arity, and BoolParameter throws NotSupportedException when
 * called directly.
 */
using System;
using System.Reflection;

namespace Evdavik.Algebra.Variables
{
    public class BoolParamFunction : Function
    {
        public BoolParamFunction(string n, int p, FunctionStyle flags) :
            base(n, p, typeof(BoolParamFunction).GetMethod("BoolParameter", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static), flags)
        { }

        public static bool BoolParameter(string key)
        {
            throw new NotSupportedException("Param is not supported in uncompiled mode");
        }

        public override ExOperator CreateExOperator(Arity f, Type resulttype, int paramcount, bool AllowParamArray)
        {
            return new ParamExOperator(f);
        }
    }
}
