/*
 * Template backed by a reflected property, reading and writing through PropertyInfo. Write-only
 * properties are refused at construction, and writes and copies throw when there is no setter. A
 * writable double property can take part in multiplication via PrepareMultiply. No code is
 * generated for this template.
 */
using System;
using System.Reflection;
using System.Xml;
using Evdavik.Compiler;

namespace Evdavik.Properties
{
    /// <summary>
    /// a PropertyTemplate that is backed by a Property
    /// </summary>
    public class PropertyPropertyTemplate : PropertyMemberTemplate
    {
        protected readonly PropertyInfo m_prop;

        public PropertyPropertyTemplate(PropertyInfo prop, string xmlname = null)
            : base(prop.Name, xmlname)
        {
            m_prop = prop;
            // Every instance can therefore read its value.
            if (!m_prop.CanRead) throw new InvalidOperationException("Property " + m_name + " is WriteOnly");
        }

        public override MemberInfo MemberInfo { get { return m_prop; } }

        public override CompiledMemberType CompiledMemberType()
        {
            return Compiler.CompiledMemberType.unknown;
        }

        public override void GenerateCode(string section, CodingParameter cp)
        {
        }

        public override ConstResult IsConst()
        {
            return ConstResult.Depends;
        }

        public override MultiplyParticels PrepareMultiply(IReadonlyTemplate t)
        {
            // Only writable double properties can be multiplied; any other property returns null.
            if (DataType != typeof(double) || !Writeable) return null;
            return new MultiplyParticels(GetAccessor<double>(), t, false);
        }

        public override void ToXML(PropertyProvider obj, XmlDocument doc, XMLUniqueNodeList xml)
        {
            // Serialization is delegated to the base only when the property has no setter; for
            // writable properties nothing is written here.
            if (!m_prop.CanWrite) base.ToXML(obj, doc, xml);
        }

        public override Type DataType
        {
            get { return m_prop.PropertyType; }
        }

        public override bool CallWithParenthesis
        {
            // Generated code refers to it as a property, without ().
            get { return false; }
        }

        public override object GetValue(object provider)
        {
            return m_prop.GetValue(provider,null);
        }
        public override void set_Value(PropertyProvider provider, object value)
        {
            if (!m_prop.CanWrite) throw new InvalidOperationException("Cannot write value of " + m_name);
            m_prop.SetValue(provider,value, null);
        }
        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            if (!m_prop.CanWrite) throw new InvalidOperationException("Cannot write value of " + m_name);
            // Copies by reading the value from source and writing it to target with the same
            // PropertyInfo.
            m_prop.SetValue(target,m_prop.GetValue(source,null),null);
        }

        public override bool Writeable
        {
            get { return m_prop.CanWrite; }
        }
        public override IPropertyAccessor GetAccessor()
        {
            // Returns this template itself as the untyped accessor.
            return this;
        }
    }
}
