/*
 * Field template that reads its value straight from the reflected field, reports itself as not
 * writable and throws NotSupportedException on every write.
 */
using System;
using System.Reflection;

namespace Evdavik.Properties
{
    public class PropertyReadonlyFieldTemplate : PropertyFieldTemplate
    {
        public PropertyReadonlyFieldTemplate(FieldInfo field, string xmlname = null): base(field, xmlname)
        {
        }

        public override object get_Value(PropertyProvider provider)
        {
            return m_field.GetValue(provider);
        }
        public override void set_Value(PropertyProvider provider, object value)
        {
            throw new NotSupportedException("Object is write protected");
        }

        public override bool Writeable { get { return false; } }
    }
}
