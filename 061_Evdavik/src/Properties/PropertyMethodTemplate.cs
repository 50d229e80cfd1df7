/*
 * Read-only template for a provider method. The value is read by invoking the method with no
 * arguments, the data type is the method's return type, and every write or copy throws. In code
 * generation it acts only on the Member section, and only when locking applies.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Evdavik.Compiler;
using System.Reflection;

namespace Evdavik.Properties
{
    /// <summary>
    /// A PropertyTemplate that contains a function
    /// </summary>
    public class PropertyMethodTemplate : PropertyMemberTemplate
    {
        protected readonly MethodInfo m_method;

        /// <summary>
        /// The base receives the method name and a null XML name.
        /// </summary>
        public PropertyMethodTemplate(MethodInfo method)
            : base(method.Name, null)
        {
            m_method = method;
        }

        public override MemberInfo MemberInfo { get { return m_method; } }

        public override CompiledMemberType CompiledMemberType()
        {
            return Compiler.CompiledMemberType.unknown;
        }

        public override void GenerateCode(string section, CodingParameter cp)
        {
            // Code is emitted only if locking is enabled, the return type is primitive and the
            // group lock creates a lock variable; otherwise nothing is written.
            if (section=="Member" && cp.TryLocking && DataType.IsPrimitive && cp.GroupLock.CreateLockVariable(cp, Name, CodeTypeName))
            {                
                // Emits a new method, hiding the base one, whose body reads base.Name() under the
                // group lock inside block 54.
                cp.BeginBlock(54, "new " + CodeModifier + " " + CodeTypeName + " " + Name + "()");
                cp.GroupLock.CreateLockGet(cp, Name, "base." + Name + "()", CodeTypeName, new List<string>());
                cp.EndBlock(54);
            }
        }

        public override ConstResult IsConst()
        {
            return ConstResult.Depends;
        }

        public override Type DataType
        {
            get { return m_method.ReturnType; }
        }

        public override object GetValue(object provider)
        {
            // Invoked with no arguments, so methods that take parameters fail here.
            return m_method.Invoke(provider, null);
        }
        public override void set_Value(PropertyProvider provider, object value)
        {
            throw new InvalidOperationException("Cannot write value of " + m_name);
        }
        public override void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            throw new InvalidOperationException("Cannot write value of " + m_name);
        }

        public override bool Writeable
        {
            get { return false; }
        }
    }

}
