/*
 * Property template that is always read-only: reads go through the property getter, and Writeable
 * is false even if a setter exists.
 */
using System;
using System.Reflection;
using Evdavik.Compiler;

namespace Evdavik.Properties
{
    public class PropertyReadonlyPropertyTemplate : PropertyPropertyTemplate
    {
        public PropertyReadonlyPropertyTemplate(PropertyInfo prop, string xmlname = null) : base(prop, xmlname)
        {
        }

        public override ConstResult IsConst()
        {
            return ConstResult.Depends;
        }

        public override object get_Value(PropertyProvider provider)
        {
            return m_prop.GetValue(provider, null);
        }
        /// <summary>
        /// Every call throws: InvalidOperationException when the property has no setter,
        /// NotSupportedException when it has one.
        /// </summary>
        public override void set_Value(PropertyProvider provider, object value)
        {
            if (!m_prop.CanWrite) throw new InvalidOperationException("Cannot write value of " + m_name);
            throw new NotSupportedException("Object is write protected");
        }

        public override bool Writeable {get {return false;} }
    }
}
