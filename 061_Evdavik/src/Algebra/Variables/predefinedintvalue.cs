/*
 * Int-typed predefined value that reports itself constant only when T is int, returning the stored
 * int. Any other T gets default and false.
 */
using Evdavik.Algebra.Formatter;

namespace Evdavik.Algebra.Variables
{
    public class PredefinedIntValue : PredefinedValue<int>
    {
        public PredefinedIntValue(string name, int initialvalue = 0) : base(name, initialvalue) { }

        public override bool IsConstant<T>(out T constantvalue)
        {
            if (typeof(T) == typeof(int))
            {
                constantvalue = (T)(object)temp;
                return true;
            }
            constantvalue = default(T);
            return false;
        }
    }
}
