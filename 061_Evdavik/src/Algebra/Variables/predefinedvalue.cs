using System;
using System.Linq.Expressions;
using Evdavik.Algebra.Formatter;

namespace Evdavik.Algebra.Variables
{
    /// <summary>
    /// Scalar holding a struct value; it is predefined and changeless.
    /// </summary>
    public abstract class PredefinedValue<T> : Variable where T : struct // the latter is added because more general types don't need this,
    // but also as a safeguard to the usage of this class. Alternatives are struct/IComparable<T> / IConvertable
    {
        protected T temp;

        protected PredefinedValue(string name, T initialvalue = default(T)) : base(name)
        {
            temp = initialvalue;
        }

        public override bool IsPredefined()
        {
            return true;
        }
        public override bool IsChangeless()
        {
            return true;
        }

        public override string ValueToString(object custom)
        {
            return temp.ToString();
        }

        public override int VariableRank => 0;

        public override Type VariableType => typeof(T);

        public override object this[object custom]
        {
            get { return temp; }
            // The value must be a boxed T, or the cast throws.
            set { temp = (T)value; }
        }

    }
}
