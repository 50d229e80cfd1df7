using System.Reflection;

namespace Evdavik.Algebra.Variables
{
    /// <summary>
    /// Public property, readable and writable as far as it has a getter and a setter.
    /// </summary>
    public class ValueProperty : ValueMember
    {
        protected readonly PropertyInfo pinfo;

        public ValueProperty(PropertyInfo p)
        {
            name = p.Name;
            type = p.PropertyType;
            read = p.CanRead;
            write = p.CanWrite;
            pinfo = p;
        }

        public override object GetValue(object o)
        {
            return pinfo.GetValue(o, null);
        }

        public override void SetValue(object o, object value)
        {
            pinfo.SetValue(o, value, null);
        }
    }
}
