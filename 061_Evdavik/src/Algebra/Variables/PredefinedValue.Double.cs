/*
 * Double-typed predefined value that reports itself constant only when T is double, returning the
 * value currently stored. Any other T yields default and false.
 */
using System.Linq.Expressions;
using Evdavik.Algebra.Formatter;

namespace Evdavik.Algebra.Variables
{
    public class PredefinedValue : PredefinedValue<double>
    {
        public PredefinedValue(string name, double initialvalue = 0) : base(name, initialvalue) { }

        public override bool IsConstant<T>(out T constantvalue)
        {
            if (typeof(T) == typeof(double))
            {
                // Boxing then unboxing lets the double pass as T, which the typeof check has
                // already shown to be double.
                constantvalue = (T)(object)temp;
                return true;
            }
            constantvalue = default(T);
            return false;
        }
    }
}
