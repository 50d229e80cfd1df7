/*
 * Data template that reads its value from the provider's storage slot at the template's dynamic
 * data index; every write throws NotSupportedException.
 */
using System;

namespace Evdavik.Properties
{
    public class PropertyReadonlyDataTemplate : PropertyDataTemplate
    {
        public PropertyReadonlyDataTemplate(string name, Type type)
            : base(name, type)
        {
        }

        public override object get_Value(PropertyProvider provider)
        {
            return provider.Storage[m_DynamicDataIndex];
        }

        public override void set_Value(PropertyProvider provider, object value)
        {
            throw new NotSupportedException("Object is write protected");
        }

        public override bool Writeable { get { return false; } }
    }
}
